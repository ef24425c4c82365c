/*
 * Opens the working database's block table and model-space record read-only inside a transaction
 * the caller supplies, and exposes them alongside that database and transaction. The caller keeps
 * the transaction; Dispose disposes only the two table objects opened here.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System;

namespace LandXmlInEx
{
    public class DBProvider : IDisposable
    {
        public Database Database { get; set; }
        public Transaction Transaction { get; set; }
        private BlockTable bt;
        private BlockTableRecord btr;

        public BlockTable BlockTable
        {
            get { return bt; }
        }

        public BlockTableRecord BlockTableRecord
        {
            get { return btr; }
        }

        public DBProvider(Transaction tr)
        {
            Database db = HostApplicationServices.WorkingDatabase;

            Database = db;
            Transaction = tr;

            bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
            // Model space is looked up by its standard key in the block table, so bt has to be
            // opened before this line.
            btr = tr.GetObject(
                bt[Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace],
                OpenMode.ForRead) as BlockTableRecord;
        }

        public void Dispose()
        {
            bt.Dispose();
            btr.Dispose();
        }
    }
}
