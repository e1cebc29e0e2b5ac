/*
 * Groups the PDF password and permission settings; both objects are created once and edited in
 * place through the read-only properties.
 */
namespace Obmevel.Express.PDF
{
	internal class Encryptor : IEncryptor
	{
		private IPassword _password;
		private IPermissions _permissions;

		public Encryptor()
		{
			_password = new Password();
			_permissions = new Permissions();
		}

		//-------------------------------------------------

		public IPassword Password
		{
			get { return _password; }
		}

		public IPermissions Permissions
		{
			get { return _permissions; }
		}
	}
}
