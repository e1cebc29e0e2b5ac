using System;

namespace Obmevel.HTML
{
    /// <summary>
    /// Представляет атрибут HTML-элемента.
    /// </summary>
    public class Attribute
    {
        private string _name;
        private string _value;

        /// <summary>
        /// Создает новый атрибут с заданным именем.
        /// </summary>
        /// <param name="name">Имя атрибута.</param>
        public Attribute(string name)
            : this(name, null) { }

        /// <summary>
        /// Создает новый атрибут с заданным именем и заданным значением.
        /// </summary>
        /// <param name="name">Имя атрибута.</param>
        /// <param name="value">Значение атрибута.</param>
        public Attribute(string name, string value)
        {
            // A name is required; a null value is allowed and stands for an attribute written
            // without a value.
            if (name == null) throw new ArgumentNullException("name");
            _name = name;
            _value = value;
        }

        /// <summary>
        /// Гет/сет свойство, возвращает/переопределяет имя атрибута.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set 
            {
                // The name stays non-null after construction too, so readers of Name never need a
                // null check.
                if (value == null) throw new ArgumentNullException();
                _name = value;
            }
        }

        /// <summary>
        /// Гет/сет свойство, возвращает/переопределяет значение атрибута.
        /// </summary>
        public string Value
        {
            get { return _value; }
            // Null is accepted here, turning the attribute back into one without a value.
            set { _value = value; }
        }
    }
}
