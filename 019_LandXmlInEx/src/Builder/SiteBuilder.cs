/*
 * Creates a Civil 3D site under a unique name, with a two-line description built from project
 * phase and profile alignment references. A null name becomes "CrossSect".
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Gis.Map.ObjectData;
using LandXmlInEx.Models;
using Legacy.Autocad.Lib;
using Legacy.WPF;
using System.Collections.Generic;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace LandXmlInEx.Builder
{
    public class SiteBuilder:Builder<SiteBuilder>
    {
        public void Build(DBProvider provider, object name, object projectPhase, object profAlignRefs)
        {            
            var siteName = name == null ? "CrossSect" : getValue(name);

            var description = "事業段階 = " + getValue(projectPhase) + "\r\n"
                + "参照縦断線形 = " + getValue(profAlignRefs);

            var civilDoc = CivilApplication.ActiveDocument;
            var uniqueName=SingletonBase<Stack>.Instance.GetUniqueSiteName(siteName);
            var newSiteId = Site.Create(civilDoc, uniqueName);
            using (Site site = provider.Transaction.GetObject(newSiteId, OpenMode.ForWrite) as Site)
            {
                site.Description = description;
            }
            // CreatedSites is keyed by the requested name, not the unique one, so only the first
            // site for a given name is recorded.
            if (!SingletonBase<Stack>.Instance.CreatedSites.ContainsKey(siteName))
            {
                SingletonBase<Stack>.Instance.CreatedSites.Add(siteName, newSiteId);
            }
        }

    }
}
