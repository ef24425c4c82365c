/*
 * Gives each alignment whose name matches an initial design speed at its starting station. The
 * name matches case-insensitively, either as is or with underscores replaced by plus signs. The id
 * is recorded on the shared Stack singleton.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Legacy.WPF;

namespace LandXmlInEx.Builder;

class AlignmentDesignSpeedBuilder : Builder<AlignmentDesignSpeedBuilder>
{
   public void Build(DBProvider provider, Object name, Object designSpeed)
   {
      if (name == null)
      {
         return;
      }

      try
      {
         foreach (ObjectId objId in provider.BlockTableRecord)
         {
            using (DBObject obj = provider.Transaction.GetObject(objId, OpenMode.ForRead))
            {
               if (obj is Alignment)
               {
                  Alignment al = obj as Alignment;
                  string seperate = "";
                  if (al.Name.Contains("_"))
                  {
                     seperate = al.Name.Replace("_", "+");
                  }
                  if (String.Compare(al.Name, getValue(name), true) == 0 || String.Compare(seperate, getValue(name), true) == 0)
                  {
                     // The alignment is upgraded to write before the speed is parsed. A parse
                     // failure therefore leaves it open for write.
                     al.UpgradeOpen();

                     double station = 0.0;
                     double designspeed = 0.0;

                     station = al.StartingStation;
                     // double.Parse throws on text that is not a number. The exception leaves the
                     // loop and is rethrown to the caller.
                     designspeed = double.Parse(getValue(designSpeed));

                     // Speeds are added only when the alignment has none, so existing entries are
                     // kept and a repeated run changes nothing.
                     if (al.DesignSpeeds.Count == 0) {
                        al.DesignSpeeds.Add(station, designspeed);
                     }

                     // The id is recorded even when no speed was added.
                     SingletonBase<Stack>.Instance.AlignmentId = objId;
                  }
               }
            }
         }
      }
      catch (Exception ex)
      {
         throw ex;
      }
   }
}
