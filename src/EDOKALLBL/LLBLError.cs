/*
 * Error code enumeration whose only member signals success.
 */
namespace EDOKALLBL
{
    public enum LLBLError
    {
        /// <summary>
        /// Zero is the default, so an unset LLBLError reads as AllOk.
        /// </summary>
        AllOk = 0
    }
}
