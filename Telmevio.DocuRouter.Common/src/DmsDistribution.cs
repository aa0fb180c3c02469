/*
 * Names three distribution choices; the enum holds no logic of its own.
 */
namespace Telmevio.DocuRouter.Common
{
    public enum DmsDistribution
    {
        DocuwareGapi,
        DocuwarePlatform,
        JobrouterRestApi
    }
}
