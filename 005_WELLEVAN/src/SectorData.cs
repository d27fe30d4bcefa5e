/*
 * Loads and saves a sector layout YAML file. The file may be a mapping with GalaxyMode, Build,
 * Description, Sectors and SolarSystems keys, or a bare list of sectors. Deserialize tries the
 * mapping form first; if that throws, it reads the file again as a list and wraps the result. Each
 * SolarSystem carries its own Sectors list of the same SectorData type. No constructor assigns
 * anything, so absent keys leave lists and strings null, flags false and numbers 0.
 */
using System.Collections.Generic;
using YamlDotNet.Serialization;
using System.IO;
using System;

namespace WELLEVAN
{

   public class SectorYamlData
   {

      public bool GalaxyMode { get; set; }
      public int Build { get; set; }
      public string Description { get; set; }
      public List<SectorData> Sectors { get; set; }
      public List<SolarSystem> SolarSystems { get; set; }


      public SectorYamlData()
      {
      }

      public static SectorYamlData Deserialize(string path)
      {
         if (!File.Exists(path))
         {
            throw new Exception(string.Format("File {0} could not be found", path));
         }
         // The catch takes any exception from the first attempt, not only a shape mismatch. If the
         // second attempt also fails, only its exception reaches the caller.
         try
         {
            // Try to parse a SectorYamlData object
            using (var reader = File.OpenText(path))
            {
               var deserializer = new Deserializer();
               return deserializer.Deserialize<SectorYamlData>(reader);
            }
         }
         catch
         {
            // Failed. Try to parse List of SectorData
            using (var reader = File.OpenText(path))
            {
               var deserializer = new Deserializer();
               var data = deserializer.Deserialize<List<SectorData>>(reader);
               // A file read this way yields GalaxyMode false, Build 0, and null Description and
               // SolarSystems.
               return new SectorYamlData() { Sectors = data };
            }
         }
      }

      /// <summary>
      /// Always writes the mapping form, so saving data loaded from a bare list turns the file into
      /// a mapping with a Sectors key. It uses a plain Serializer with no configured default-value
      /// handling, unlike the other two YAML classes.
      /// </summary>
      public static bool Serialize(string path, SectorYamlData data)
      {
         using (var writer = File.CreateText(path))
         {
            Serializer serializer = new Serializer();
            serializer.Serialize(writer, data);
         }
         return true;
      }

      public class SectorData
      {

         public List<int> Coordinates { get; set; }
         public string Color { get; set; }
         public string Icon { get; set; }
         public bool OrbitLine { get; set; }
         public string ImageTemplateDir { get; set; }
         public string SectorMapType { get; set; }
         public List<List<string>> Playfields { get; set; }
         public List<string> Allow { get; set; }
         public List<string> Deny { get; set; }

         public SectorData()
         {
         }
      }

      public class SolarSystem
      {
         public string Name { get; set; }
         public string StarClass { get; set; }
         public bool HideFromMap { get; set; }
         public List<int> Coordinates { get; set; }
         public List<SectorData> Sectors { get; set; }

         public SolarSystem()
         {
         }
      }
   }
}
