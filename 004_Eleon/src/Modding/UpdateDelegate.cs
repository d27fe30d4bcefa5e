/*
 * Parameterless void callback signature that passes no data to handlers.
 */
using UnityEngine;

namespace Eleon.Modding
{
    public delegate void UpdateDelegate();
}
