/*
 * Base record type whose only member, the string RecID, is inherited by each record class derived
 * from it.
 */
namespace DMOut.Common
{
    public class DMRecord
    {
        public string RecID;
    }
}
