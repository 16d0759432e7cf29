// Stand-in for the engine's security boost server ACSBST (IBst and its coclass CBstClass): on
// Windows it lends a process the rights of the product's service account. There are no such rights
// to lend here: it keeps whether the process's boost is on. Init takes the caller's password as given.
using System;

namespace Galtarix.ACSBST
{
	public interface IBst
	{
		void Init(ref string strPassword);
		void Boost();
		void Revert();
		bool IsBoostActive();
		void Cleanup();
	}

	public class CBstClass : IBst
	{
		private static bool s_bActive;
		private bool m_bInitialized;

		public void Init(ref string strPassword)
		{
			m_bInitialized = true;
		}

		public void Boost()
		{
			Initialized();
			s_bActive = true;
		}

		public void Revert()
		{
			Initialized();
			s_bActive = false;
		}

		public bool IsBoostActive()
		{
			Initialized();
			return s_bActive;
		}

		/// <summary>Ends this object's session; the process keeps its boost state.</summary>
		public void Cleanup()
		{
			m_bInitialized = false;
		}

		private void Initialized()
		{
			if (!m_bInitialized)
			{
				throw new InvalidOperationException("The security boost server is not initialised.");
			}
		}
	}
}
