/*
 * Extension helpers shared by the data types: binary read and write for Vector3, lists and
 * dictionaries, an obsolete-parameter log message, and reflection that applies DefaultValue
 * attributes. Collections are framed by a presence flag and an int count, so null and empty stay
 * distinct after a round trip. Each Write needs the matching Read with the same element order.
 */
#pragma warning disable S101 // Type names should comply with a naming convention, intentional backward compatible

using Eleon;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using UnityEngine;

[Obfuscation(Exclude = true)] // see https://docs.microsoft.com/en-us/dotnet/api/system.reflection.obfuscationattribute?view=netframework-4.7.2
public static class SharedUtils
{
    public static void LogObsolete(string yamlName, string section, string param, string msg, bool isError = false)
    {
        // For example, ("PDA", "Chapter", "EnableChapters", msg) gives "PDA.yaml: Chapter
        // parameter 'EnableChapters' is obsolete: " followed by msg.
        var s = $"{yamlName}.yaml: {section} parameter '{param}' is obsolete: {msg}";
        if (isError)
        {
            EleonUtils.LogError(s);
        }
        else
        {
            EleonUtils.LogWarning(s);
        }
    }

    public static Vector3 ReadVector3(this BinaryReader br)
    {
        // C# evaluates arguments left to right, so components are read in x, y, z order, matching
        // Write.
        return new Vector3(br.ReadSingle(), br.ReadSingle(), br.ReadSingle());
    }

    public static void Write(this BinaryWriter bw, Vector3 v)
    {
        bw.Write(v.x);
        bw.Write(v.y);
        bw.Write(v.z);
    }

    public static void Write<T>(this BinaryWriter bw, List<T> data, Action<T> write)
    {
        bool hasData = data != null;
        bw.Write(hasData);
        if (hasData)
        {
            // Layout: a bool for presence, then an int count, then each element through the
            // caller's delegate; a null list writes only false.
            bw.Write(data.Count);
            data.ForEach(elem => write(elem));
        }
    }

    public static List<T> ReadList<T>(this BinaryReader br, Func<T> read)
    {
        List<T> ret = null;

        bool hasData = br.ReadBoolean();
        if (hasData)
        {
            var count = br.ReadInt32();
            // The read delegate must consume exactly what the element writer produced, or every
            // following read shifts.
            ret = new List<T>(count);
            for (int i = 0; i < count; i++)
            {
                ret.Add(read());
            }
        }
        return ret;
    }

    public static void Write<K, V>(this BinaryWriter bw, Dictionary<K, V> data, Action<KeyValuePair<K, V>> write)
    {
        bool hasData = data != null;
        bw.Write(hasData);
        if (hasData)
        {
            bw.Write(data.Count);
            foreach(var item in data)
            {
                write(item);
            }
        }
    }

    public static Dictionary<K, V> ReadDict<K, V>(this BinaryReader br, Func<(K, V)> read)
    {
        Dictionary<K, V> ret = null;

        bool hasData = br.ReadBoolean();
        if (hasData)
        {
            var count = br.ReadInt32();
            ret = new Dictionary<K, V>(count);
            for (int i = 0; i < count; i++)
            {
                (K key, V value) = read();
                // Dictionary.Add throws on a duplicate key, so the stream must not contain
                // repeated keys.
                ret.Add(key, value);
            }
        }
        return ret;
    }

    public static void SetPropertyDefaultValues(this object obj)
    {
        var properties = obj.GetType().GetProperties();
        foreach (var prop in properties)
        {
            // Only the first DefaultValue attribute of each public property is applied; SetValue
            // throws if the property has no setter or the value does not fit its type.
            var attrs = (DefaultValueAttribute[])prop.GetCustomAttributes(typeof(DefaultValueAttribute), false);
            if (attrs.Length > 0)
            {
                prop.SetValue(obj, attrs[0].Value, null);
            }
        }
    }
}
