/*
 * Selects which report field Page.Publish writes as the XPS creator, starting with the creator
 * itself.
 */
namespace Obmevel.Express.XPS
{
	internal class Info : IInfo
	{
		private CreatorType _creatorType;

		public Info()
		{
			_creatorType = CreatorType.Creator;
		}

		//-------------------------------------------------

		public CreatorType CreatorType
		{
			get { return _creatorType; }

			set { _creatorType = value; }
		}

	}
}
