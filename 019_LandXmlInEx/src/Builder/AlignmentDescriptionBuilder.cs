/*
 * Builds a seven-line description of structure, grade, design traffic volume, bank side,
 * calculation method and main and sub station intervals. It writes that description onto every
 * alignment whose name matches case-insensitively, either as is or with underscores replaced by
 * plus signs. The matched id goes to the shared Stack singleton.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DataShortcuts;
using Autodesk.Civil.DatabaseServices;
using Legacy.WPF;

namespace LandXmlInEx.Builder;

public class AlignmentDescriptionBuilder : Builder<AlignmentDescriptionBuilder>
{
   public void Build(DBProvider provider, object name, object method, object interval_main,
                     object interval_sub, object designGmType, object classification,
                     object trafficVolume, object side)
   {
      // Only the name is checked. The other values may be null and are still passed to getValue.
      if (name == null)
      {
         return;
      }

      // The text is built once before the loop, so every match gets identical text.
      var description = "構築物情報 = " + getValue(designGmType) + "\r\n規格・等級 = " + getValue(classification) + "\r\n設計交通量 = " + getValue(trafficVolume) + "\r\n左右岸区分 = " + getValue(side) + "\r\n設計計算手法名 = " + getValue(method) + "\r\n主測点間隔 = " + getValue(interval_main) + "\r\n副測点間隔 = " + getValue(interval_sub);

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
                  al.UpgradeOpen();
                  // This assignment replaces any earlier text. The corridor builder appends with
                  // +=, so it must run after this builder or its lines are lost.
                  al.Description = description;

                  SingletonBase<Stack>.Instance.AlignmentId = objId;
               }
            }
         }
      }
   }
}
