namespace Obmevel.PDF.Atoms
{
    /// <summary>
    /// Indirect reference "id 0 R" to a document object; the id is read when written.
    /// </summary>
    internal class Reference : IAtom
    {
        private IObject _target;

        public Reference(IObject target)
        {
            _target = target;
        }

        public void Write(Writer writer)
        {
            writer.Write(_target.Id);
            writer.Write(" 0 R");
        }
    }
}
