/*
 * Sensitivity levels 0 to 3, where 0 means none is set.
 */
namespace CDO
{
    public enum cdoSensitivityValues
    {
        cdoSensitivityNone = 0,
        cdoPersonal = 1,
        cdoPrivate = 2,
        cdoCompanyConfidential = 3
    }
}
