// Stand-in for the maker's framework: the eBook field types and the helpers that write a row into a book's header table.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class ModEnums
    {
        public enum FieldType { Text, Memo, Logic, eString, eStringNormalized, Texto, Fecha, SINO, Numero }
    }

    public static class Functions
    {
        /// <summary>Adds a row to the book's header table with the next NUM_DOC and returns that NUM_DOC.</summary>
        public static int InsertinBook(string bookName, List<CLS_FieldValues> values, IDbTransaction transaction)
        {
            using (var connection = SqlHelper.OpenConnection(PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
            using (var tx = connection.BeginTransaction())
            {
                var next = SqlHelper.CreateCommand(connection, $"SELECT COALESCE(MAX(ABS(NUM_DOC)), 0) + 1 FROM {bookName}").ExecuteScalar();
                int numDoc = Convert.ToInt32(next);
                var parameters = Parameters(values);
                parameters["@NUM_DOC"] = numDoc;
                string sql = $"INSERT INTO {bookName} (NUM_DOC, {string.Join(", ", values.Select(v => v.FieldName))}) " +
                             $"VALUES (@NUM_DOC, {string.Join(", ", values.Select((v, i) => "@p" + i))})";
                SqlHelper.CreateCommand(connection, sql, parameters).ExecuteNonQuery();
                tx.Commit();
                return numDoc;
            }
        }

        /// <summary>Writes the values into the header row whose NUM_DOC is id; returns the rows changed.</summary>
        public static int UpdateinBook(string bookName, List<CLS_FieldValues> values, IDbTransaction transaction, long id)
        {
            var parameters = Parameters(values);
            parameters["@NUM_DOC"] = id;
            string sql = $"UPDATE {bookName} SET {string.Join(", ", values.Select((v, i) => v.FieldName + " = @p" + i))} WHERE NUM_DOC = @NUM_DOC";
            using (var connection = SqlHelper.OpenConnection(PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
                return SqlHelper.CreateCommand(connection, sql, parameters).ExecuteNonQuery();
        }

        private static Dictionary<string, object> Parameters(List<CLS_FieldValues> values)
        {
            return values.Select((v, i) => new { Name = "@p" + i, Value = ToDbValue(v) }).ToDictionary(p => p.Name, p => p.Value);
        }

        private static object ToDbValue(CLS_FieldValues field)
        {
            if (field.Value == null) return DBNull.Value;
            switch (field.FieldType)
            {
                case ModEnums.FieldType.Logic:
                case ModEnums.FieldType.SINO:
                    return Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(field.Value);
                case ModEnums.FieldType.Numero:
                    return decimal.Parse(field.Value, NumberStyles.Any, CultureInfo.InvariantCulture);
                case ModEnums.FieldType.Fecha:
                    return DateTime.Parse(field.Value, CultureInfo.InvariantCulture);
                case ModEnums.FieldType.eStringNormalized:
                    return field.Value.Normalize();
                default:
                    return field.Value;
            }
        }
    }
}
