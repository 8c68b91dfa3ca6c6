/*
 * Exposes one static, settable ImportFun reference shared across the process.
 */
namespace DataImport
{
    public class ImportCommon
    {

        public static ImportFun _improtfun { get; set; }
        
    }
}
