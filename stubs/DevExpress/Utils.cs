// Stand-in for DevExpress: shared utility types (images, appearance, boolean options).
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { Default, True, False }

    /// <summary>The serialized images of a collection; the suite's images are blank, so it carries none.</summary>
    public class ImageCollectionStreamer { }

    public class ImageCollection : Component, ISupportInitialize
    {
        /// <summary>
        /// The stream is only kept here; in DevExpress, setting ImageStream loads the collection's
        /// images from it.
        /// </summary>
        public ImageCollectionStreamer ImageStream { get; set; }
        public ImageNames Images { get; } = new ImageNames();

        public void BeginInit() { }
        public void EndInit() { }

        public class ImageNames
        {
            private readonly Dictionary<int, string> names = new Dictionary<int, string>();

            public void SetKeyName(int index, string name) => names[index] = name;
        }
    }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
    }

    public class AppearanceObject
    {
        public FontStyle FontStyleDelta { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
    }

    public class ImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
        public DefaultBoolean AllowGlyphSkinning { get; set; }
    }
}
