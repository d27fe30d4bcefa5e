/*
 * Abstract base exposing calls to a named method, with or without arguments, returning object.
 */
using System;

namespace Eleon.Modding
{
    abstract public class ScriptInstance
    {
        abstract public object Call(string methodName);
        abstract public object Call(string methodName, params Object[] arguments);
    }
}
