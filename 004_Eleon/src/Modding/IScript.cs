/*
 * Declares script handling for mods: create a named domain, compile source text or a file into a
 * type or an instance within it, and start or stop coroutines.
 */
using System.Collections;
using System.Collections.Generic;
using UnityEngine;

namespace Eleon.Modding
{
    public interface IScript
    {
        ScriptDomain CreateDomain(string name);
        ScriptInstance CompileAndCreateInstance(ScriptDomain domain, string script, bool bFile = false);
        ScriptType Compile(ScriptDomain domain, string script, bool bFile = false);
        ScriptInstance CreateInstance(ScriptType scriptType);

        Coroutine StartCoroutine(IEnumerator e);
        void StopCoroutine(IEnumerator e);
        void StopCoroutine(Coroutine coroutine);

    }
}
