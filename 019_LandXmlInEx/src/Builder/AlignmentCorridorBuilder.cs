/*
 * Appends a roadway name and its referenced alignments to the description of each alignment in the
 * provider's block table record whose name matches the given name. The match ignores case, and it
 * also accepts the alignment name with underscores turned into plus signs. The id of the matched
 * alignment is stored on the shared Stack singleton.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Legacy.WPF;

namespace LandXmlInEx.Builder;

/// <summary>
/// Records the roadway (its name and referenced alignments) on the alignment of the given name.
/// </summary>
class AlignmentCorridorBuilder : Builder<AlignmentCorridorBuilder>
{
   public AlignmentCorridorBuilder() { }

   public void Build(DBProvider provider, object name, object roadwayName, object alignmentRefs)
   {
      // A null name or roadway name leaves every alignment unchanged. A null alignmentRefs is
      // still passed to getValue.
      if (name == null || roadwayName == null)
      {
         return;
      }

      foreach (ObjectId objId in provider.BlockTableRecord)
      {
         using (DBObject obj = provider.Transaction.GetObject(objId, OpenMode.ForRead))
         {
            if (obj is Alignment)
            {
               Alignment al = obj as Alignment;
               // For "A_1", seperate becomes "A+1", so the name "a+1" matches.
               string seperate = "";
               if (al.Name.Contains("_"))
               {
                  seperate = al.Name.Replace("_", "+");
               }
               if (System.String.Compare(al.Name, getValue(name), true) == 0 || System.String.Compare(seperate, getValue(name), true) == 0)
               {
                  // The object was opened ForRead, so it must be upgraded before its Description
                  // can be changed.
                  al.UpgradeOpen();
                  // The roadway lines follow the lines the description builder wrote.
                  al.Description += "\r\n道路名 = " + getValue(roadwayName) + "\r\n参照線形 = " + getValue(alignmentRefs);

                  // With several matches, the last one found wins.
                  SingletonBase<Stack>.Instance.AlignmentId = objId;
               }
            }
         }
      }
   }
}
