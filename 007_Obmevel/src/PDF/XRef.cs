/*
 * Formats one PDF cross-reference entry: the offset zero-padded to ten digits, the generation
 * zero-padded to five, then a free or in-use marker, each followed by a space.
 */
namespace Obmevel.PDF
{
    internal class XRef
    {
        private int _offset;
        private int _generationId;

        public XRef(int offset, int generationId)
        {
            _offset = offset;
            _generationId = generationId;
        }

        public string ResourceName()
        {
            string strOffset = _offset.ToString();
            string strGenerationId = _generationId.ToString();

            string res = "";
            res += new string('0', 10 - strOffset.Length) + strOffset + " ";
            res += new string('0', 5 - strGenerationId.Length) + strGenerationId + " ";
            // Generation 65535 is treated as the free entry, so XRef(0, 65535) gives "0000000000
            // 65535 f " and XRef(15, 0) gives "0000000015 00000 n ".
            if (_generationId == 65535)
            {
                res += "f ";
            }
            else
            {
                res += "n ";
            }

            return res;
        }
    }
}
