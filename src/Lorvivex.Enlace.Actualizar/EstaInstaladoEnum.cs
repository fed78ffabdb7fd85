/*
 * Defines three installation states: installed, not installed, and unknown.
 */
using System.Runtime.CompilerServices;

namespace Lorvivex.Enlace.Actualizar
{
	public enum EstaInstaladoEnum
	{
		InstaladoSI,
		InstaladoNO,
		NoSeSabe
	}
}
