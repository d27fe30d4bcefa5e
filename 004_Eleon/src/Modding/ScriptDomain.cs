/*
 * Empty abstract base type with no members of its own.
 */
namespace Eleon.Modding
{
    abstract public class ScriptDomain
    {
    }
}
