using System;

namespace MapSuiteMrSids
{
	internal class MyString : IDisposable {

		private unsafe sbyte* pAStr;

		/// <summary>
		/// Copies the string into ANSI chars in native memory, which Dispose frees.
		/// </summary>
		public unsafe MyString(string value) {
			pAStr = (sbyte*)System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(value);
		}

		/// <summary>
		/// Returns the native pointer itself, which is no longer valid after Dispose.
		/// </summary>
		public unsafe sbyte* GetAnsiCharArray() {
			return pAStr;
		}
		private unsafe void FreeString() {
			NativeSdk.Delete((void*)pAStr);
		}

		protected virtual unsafe void Dispose(bool disposing) {
			if (disposing) {
				NativeSdk.Delete((void*)pAStr);
			}
		}
		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}

	}
}
