/*
 * Copies the author and company into the active Civil document's LandXML export identification
 * settings. The values are read from the active document, not from the provider.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;

namespace LandXmlInEx.Builder;

public class LandXmlSettingBuilder : Builder<LandXmlSettingBuilder>
{
   public void Build(DBProvider provider, object author, object campany)
   {
      CivilDocument civilDoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument;

      // Identification output is switched on when either value is given. When both are null, the
      // flag keeps its previous setting.
      if (author != null || campany != null)
      {
         civilDoc.Settings.LandXMLSettings.Export.Identification.WriteIdentificationElements = true;
      }
      // A null value clears the field so that an earlier creator or company does not carry over.
      if (author != null)
         civilDoc.Settings.LandXMLSettings.Export.Identification.Creator = getValue(author);
      else
         civilDoc.Settings.LandXMLSettings.Export.Identification.Creator = "";

      if (campany != null)
         civilDoc.Settings.LandXMLSettings.Export.Identification.Company = getValue(campany);
      else
         civilDoc.Settings.LandXMLSettings.Export.Identification.Company = "";
   }
}
