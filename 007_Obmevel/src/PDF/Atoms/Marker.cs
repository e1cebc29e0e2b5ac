namespace Obmevel.PDF.Atoms
{
    /// <summary>
    /// Writes an atom and keeps the writer counts where it starts and ends, so that the place
    /// can be written over later (signature contents and byte range).
    /// </summary>
    internal class Marker : IAtom
    {
        private IAtom _atom;
        private int _start;
        private int _end;

        public Marker(IAtom atom)
        {
            _atom = atom;
        }

        public int Start
        {
            get { return _start; }
        }

        public int End
        {
            get { return _end; }
        }

        public void Write(Writer writer)
        {
            _start = writer.Counter;
            _atom.Write(writer);
            _end = writer.Counter;
        }
    }
}
