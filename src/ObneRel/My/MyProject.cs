using Microsoft.VisualBasic.ApplicationServices;

namespace ObneRel.My
{
	// My.Application as a Visual Basic project has it: CKitImagen reads its Info.
	internal static class MyProject
	{
		private static readonly ApplicationBase application = new ApplicationBase();

		internal static ApplicationBase Application
		{
			get { return application; }
		}
	}
}
