using System;
using System.Collections.Generic;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    /// <summary>
    /// Action that jumps to a destination within the document.
    /// </summary>
    internal class GotoAction : Action
    {
        #region Переменные класса
        private Destination _destination;
        #endregion

        #region Конструктор
        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        /// <param name="destination">Место назначения при срабатывании действия</param>
        public GotoAction(Destination destination)
        {
            _destination = destination;
        }
        #endregion

        #region Перегрузка методов класса Action
        /// <summary>
        /// Метод записи объекта в PDF документ
        /// </summary>
        /// <param name="writer">Объект PDF документа, в который производится запись содержимого объекта</param>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            Dictionary goToDict = new Dictionary();
            goToDict.WrapBound = 1;
            goToDict.Add(new Name("Type"), new Name("Action"));
            goToDict.Add(new Name("S"), new Name("GoTo"));
            // The destination is written inline rather than as a reference to a separate object.
            goToDict.Add(new Name("D"), _destination);

            goToDict.Write(writer);

            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }
}
