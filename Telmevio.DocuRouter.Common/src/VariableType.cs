/*
 * Three variable kinds with explicit values 0 to 2; no logic here.
 */
namespace Telmevio.DocuRouter.Common
{
    public enum VariableType
    {
        Static = 0,
        Query = 1,
        DocuwareField = 2
    }
}
