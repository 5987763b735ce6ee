/*
 * Three spreadsheet output formats for conversion: Xlsx, Xls and Csv.
 */
using Newtonsoft.Json;

namespace fvp3.Data.Batch
{
    public enum SpreadsheetConvertOption
    {
        Xlsx,
        Xls,
        Csv
    }
}
