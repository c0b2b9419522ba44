/*
 * Defines three event kinds: two foot-related ones and one general kind.
 */
namespace GraphPage
{
    public enum EEventTypes
    {
        FootContact,
        FootOff,
        General
    }
}
