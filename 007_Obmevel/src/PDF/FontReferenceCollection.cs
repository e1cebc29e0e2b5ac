/*
 * Plain list of a font's references, in the order Font.CharCode creates them.
 */
using System.Collections.Generic;

namespace Obmevel.PDF
{
    internal class FontReferenceCollection : List<FontReference>
    {

        #region Конструктор
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public FontReferenceCollection()
        {
        }
        #endregion

    }
}
