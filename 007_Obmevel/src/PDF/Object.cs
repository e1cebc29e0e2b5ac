using System;

namespace Obmevel.PDF
{
    /// <summary>
    /// Реализуeт интерфейс <see cref="Obmevel.PDF.IObject"/>
    /// </summary>
    internal class Object : IObject, Atoms.IAtom
    {
        #region Переменные класса
        /// <summary>
        /// Ссылка на объект PDF документа. См. <see cref="Obmevel.PDF.Document"/>
        /// </summary>
        protected Document _document;

        /// <summary>
        /// Идентификатор объекта в PDF документе
        /// </summary>
        protected int _id;

        /// <summary>
        /// Значение объекта
        /// </summary>
        protected Atoms.IAtom _value;
        #endregion

        #region Конструкторы
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public Object() { }
        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        /// <param name="value">Значение, на которое ссылается объект</param>
        public Object(Atoms.IAtom value)
        {
            _value = value;
        }
        #endregion

        #region Свойства
        /// <summary>
        /// Свойство. Ссылка на объект PDF документа. См. <see cref="Obmevel.PDF.Document"/>
        /// </summary>
        public Document Document
        {
            get { return _document; }
            set { _document = value; }
        }

        /// <summary>
        /// Свойство. Идентификатор объекта в PDF документе
        /// </summary>
        public int Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Свойство. Значение объекта
        /// </summary>
        public Atoms.IAtom Value
        {
            get { return _value; }
            set { _value = value; }
        }
        #endregion

        #region Методы класса
        /// <summary>
        /// Специальный метод, который вызывается сразу после добавления объекта в пулл объектов
        /// документа. Может использоваться, например, для добавления вложенных объектов.
        /// </summary>
        public virtual void AddNotify() { }
        #endregion

        #region Реализация интерфейса IObject
        /// <summary>
        /// Метод записи объекта в PDF документ
        /// </summary>
        /// <param name="writer">Объект PDF документа, в который производится запись содержимого объекта</param>
        public virtual void Write(Writer writer)
        {
            // Writes the indirect-object header "<id> 0 obj"; the generation number is always 0,
            // so an object id must be unique within the document.
            writer.Write(_id);
            writer.Write(" 0 obj");
            // Byte 10 is a line feed separating the header, the value and "endobj"; derived
            // classes repeat this same framing in their own Write overrides.
            writer.Write((byte)10);
            // A null value still produces a well-formed but empty object body.
            if (_value != null)
            {
                _value.Write(writer);
            }
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }
}
