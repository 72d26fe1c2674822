// Stand-in for the maker's framework: one column value of a book row, as InsertinBook / UpdateinBook write it.
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;

namespace LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
{
    public class CLS_FieldValues
    {
        public CLS_FieldValues(string fieldName, string value, ModEnums.FieldType fieldType)
        {
            FieldName = fieldName;
            Value = value;
            FieldType = fieldType;
        }

        public string FieldName { get; }
        public string Value { get; }
        public ModEnums.FieldType FieldType { get; }
    }
}
