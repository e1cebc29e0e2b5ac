/*
 * Chooses which report field Page.Publish writes as the PDF author, defaulting to the author. It
 * also controls whether the creator is written at all.
 */
namespace Obmevel.Express.PDF
{
	internal class Info : IInfo
	{
		private AuthorType _authorType;
		private bool _showCreator;

		public Info()
		{
			_authorType = AuthorType.Author;
		}

		//-------------------------------------------------

		public AuthorType AuthorType
		{
			get { return _authorType; }

			set { _authorType = value; }
		}

		public bool ShowCreator
		{
			get { return _showCreator; }

			set { _showCreator = value; }
		}

	}
}
