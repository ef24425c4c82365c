/*
 * Hooks the plugin into AutoCAD's load and unload. On load it subscribes static AcrxEntryPoint
 * handlers to document creation and destruction and to command start and end in each open
 * document, then starts the shared instance. On unload it detaches the same handlers in reverse
 * order and stops the instance.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

using Autodesk.AutoCAD.ApplicationServices.Core;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AeccCustomDraw
{
    public class MyPlugin : IExtensionApplication
    {
        /// <summary>
        /// Single shared instance, started in Initialize and stopped in Terminate.
        /// </summary>
        public static AcrxEntryPoint acrxEntryPoint = new AcrxEntryPoint();

        void IExtensionApplication.Initialize()
        {

            Application.DocumentManager.DocumentCreated += AcrxEntryPoint.OnCreated;
            Application.DocumentManager.DocumentToBeDestroyed += AcrxEntryPoint.OnDestroyed;
            // Documents already open before load raise no DocumentCreated, so their
            // CommandWillStart and CommandEnded handlers are attached here.
            foreach (Document doc in Application.DocumentManager)
            {
                doc.CommandWillStart += AcrxEntryPoint.CommandWillStart;
                doc.CommandEnded += AcrxEntryPoint.OnCommandEnded;
            }

            acrxEntryPoint.Start();
        }

        void IExtensionApplication.Terminate()
        {
            // Only documents still open at unload are detached here.
            foreach (Document doc in Application.DocumentManager)
            {
                doc.CommandWillStart -= AcrxEntryPoint.CommandWillStart;
                doc.CommandEnded -= AcrxEntryPoint.OnCommandEnded;
            }

            Application.DocumentManager.DocumentToBeDestroyed -= AcrxEntryPoint.OnDestroyed;
            Application.DocumentManager.DocumentCreated -= AcrxEntryPoint.OnCreated;

            // Stopped only after every handler has been removed.
            acrxEntryPoint.Stop();
        }
    }
}
