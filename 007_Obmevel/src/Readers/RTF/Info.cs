/*
 * Collects the document information fields (title, subject, author, manager, company, operator,
 * category and keywords), each in its own character buffer. A field can be filled whole through
 * its property, which clears the buffer first, or one character at a time through its Process
 * method, which only appends. Reading a property builds a new string from the buffer's current
 * contents. TextReader receives an Info in OnInfo but takes nothing from it.
 */
using Obmevel.Utils;

namespace Obmevel.Readers.RTF
{
    internal class Info
    {
        private CharBuffer _title;
        private CharBuffer _subject;
        private CharBuffer _author;
        private CharBuffer _manager;
        private CharBuffer _company;
        private CharBuffer _operator;
        private CharBuffer _category;
        private CharBuffer _keywords;

        /// <summary>
        /// Every buffer is created up front, so the getters, setters and Process methods never meet
        /// a null buffer.
        /// </summary>
        public Info()
        {
            _title = new CharBuffer(50);
            _subject = new CharBuffer(50);
            _author = new CharBuffer(50);
            _manager = new CharBuffer(50);
            _company = new CharBuffer(50);
            _operator = new CharBuffer(50);
            _category = new CharBuffer(50);
            _keywords = new CharBuffer(50);
        }

        /// <summary>
        /// Assigning replaces the text, and a later ProcessTitle call extends the assigned value
        /// rather than starting over.
        /// </summary>
        public string Title
        {
            get
            {
                return _title.ToString();
            }
            set
            {
                _title.Clear();
                _title.Add(value);
            }
        }

        public string Subject
        {
            get
            {
                return _subject.ToString();
            }
            set
            {
                _subject.Clear();
                _subject.Add(value);
            }
        }

        public string Author
        {
            get
            {
                return _author.ToString();
            }
            set
            {
                _author.Clear();
                _author.Add(value);
            }
        }

        public string Manager
        {
            get
            {
                return _manager.ToString();
            }
            set
            {
                _manager.Clear();
                _manager.Add(value);
            }
        }

        public string Company
        {
            get
            {
                return _company.ToString();
            }
            set
            {
                _company.Clear();
                _company.Add(value);
            }
        }

        public string Operator
        {
            get
            {
                return _operator.ToString();
            }
            set
            {
                _operator.Clear();
                _operator.Add(value);
            }
        }

        public string Category
        {
            get
            {
                return _category.ToString();
            }
            set
            {
                _category.Clear();
                _category.Add(value);
            }
        }

        public string Keywords
        {
            get
            {
                return _keywords.ToString();
            }
            set
            {
                _keywords.Clear();
                _keywords.Add(value);
            }
        }

        /// <summary>
        /// Appends without filtering, unlike Font.ProcessName, which drops ';'. Any delimiter the
        /// caller passes therefore lands in the title.
        /// </summary>
        public void ProcessTitle(char ch)
        {
            _title.Add(ch);

        }

        public void ProcessSubject(char ch)
        {
            _subject.Add(ch);
        }

        public void ProcessAuthor(char ch)
        {
            _author.Add(ch);
        }

        public void ProcessManager(char ch)
        {
            _manager.Add(ch);
        }

        public void ProcessCompany(char ch)
        {
            _company.Add(ch);
        }

        public void ProcessOperator(char ch)
        {
            _operator.Add(ch);
        }

        public void ProcessCategory(char ch)
        {
            _category.Add(ch);
        }

        /// <summary>
        /// Follows the same append-only pattern as the other Process methods. Nothing here
        /// separates individual keywords, so any separators must come from the characters passed
        /// in.
        /// </summary>
        public void ProcessKeywords(char ch)
        {
            _keywords.Add(ch);
        }
    }
}
