/*
 * Importance levels numbered from 0 for low to 2 for high.
 */
namespace CDO
{
    public enum cdoImportanceValues
    {
        cdoLow = 0,
        cdoNormal = 1,
        cdoHigh = 2
    }
}
