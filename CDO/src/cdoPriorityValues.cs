/*
 * Priority levels from -1 for non-urgent to 1 for urgent.
 */
namespace CDO
{
    public enum cdoPriorityValues
    {
        cdoPriorityNonUrgent = -1,
        cdoPriorityNormal = 0,
        cdoPriorityUrgent = 1
    }
}
