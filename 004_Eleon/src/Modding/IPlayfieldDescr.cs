/*
 * Describes a playfield by a settable name and type, plus a read-only instance flag.
 */
using Eleon;
using Eleon.Modding;
using UnityEngine;

namespace Eleon.Modding
{
    public interface IPlayfieldDescr
    {
        string PlayfieldName { get; set; }
        PlayfieldType PlayfieldType { get; set; }
        bool IsInstance { get; }

    }


}
