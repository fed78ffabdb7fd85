using Microsoft.VisualBasic.ApplicationServices;

namespace ObneRel.My
{
	// The My.Application of the Visual Basic library this part was compiled from: CKitImagen reads its Info.
	internal static class MyProject
	{
		private static readonly ApplicationBase application = new ApplicationBase();

		internal static ApplicationBase Application
		{
			get { return application; }
		}
	}
}
