// Stand-in for Crystal Reports, a report renderer that is not rebuilt here: ReportDocument loads the report file,
// keeps the parameter values, and ExportToDisk writes a small valid PDF naming the report and those values.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace CrystalDecisions.Shared
{
    public enum ExportFormatType { PortableDocFormat = 5 }
}

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : IDisposable
    {
        private readonly List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();

        public string FileName { get; private set; }

        public void Load(string fileName)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("No se encontró el reporte.", fileName);
            FileName = fileName;
        }

        public void SetParameterValue(string name, object value)
        {
            parameters.RemoveAll(p => p.Key == name);
            parameters.Add(new KeyValuePair<string, object>(name, value));
        }

        /// <summary>
        /// Here the format is ignored and the PDF holds only the report's name and parameter
        /// values, unlike Crystal Reports, which renders the report itself in the format asked for.
        /// </summary>
        public void ExportToDisk(Shared.ExportFormatType format, string fileName)
        {
            var lines = new List<string> { "Reporte: " + Path.GetFileNameWithoutExtension(FileName) };
            lines.AddRange(parameters.Select(p => $"{p.Key} = {p.Value}"));
            File.WriteAllBytes(fileName, Pdf(lines));
        }

        /// <summary>One page of Helvetica text, one line each.</summary>
        private static byte[] Pdf(List<string> lines)
        {
            string Escape(string s) => s.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
            string text = "BT /F1 12 Tf 50 780 Td 16 TL " + string.Concat(lines.Select(l => $"({Escape(l)}) Tj T* ")) + "ET";
            var objects = new[]
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                $"<< /Length {Encoding.GetEncoding(1252).GetByteCount(text)} >>\nstream\n{text}\nendstream"
            };
            var encoding = Encoding.GetEncoding(1252);
            var pdf = new MemoryStream();
            void Write(string s) { byte[] b = encoding.GetBytes(s); pdf.Write(b, 0, b.Length); }
            Write("%PDF-1.4\n");
            var offsets = new List<long>();
            for (int i = 0; i < objects.Length; i++)
            {
                offsets.Add(pdf.Position);
                Write($"{i + 1} 0 obj\n{objects[i]}\nendobj\n");
            }
            long xref = pdf.Position;
            Write($"xref\n0 {objects.Length + 1}\n0000000000 65535 f \n" + string.Concat(offsets.Select(o => $"{o:D10} 00000 n \n")));
            Write($"trailer\n<< /Size {objects.Length + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
            return pdf.ToArray();
        }

        /// <summary>
        /// Close and Dispose do nothing here; in Crystal Reports they release the loaded report.
        /// </summary>
        public void Close() { }

        public void Dispose() { }
    }
}
