namespace Obmevel.WMF
{
    /// <summary>
    /// A graphics object created by a metafile record and later selected by its table index.
    /// </summary>
    internal abstract class Object
    {
        public abstract ObjectType Type { get; }

        /// <summary>
        /// Reads the object's fields from the record parameters.
        /// </summary>
        public abstract void Load(Reader reader);
    }

    /// <summary>
    /// An object the player keeps a table slot for but does not draw with (palette, region,
    /// bitmap).
    /// </summary>
    internal class DefaultObject : Object
    {
        public override ObjectType Type
        {
            get { return ObjectType.Default; }
        }

        public override void Load(Reader reader)
        {
        }
    }
}
