/*
 * Pairs a pointer to a native triangle-mesh vector with a managed list of TriangleMeshWrapper
 * objects. Count, the indexer and enumeration read only the managed list, while Instance exposes
 * the native pointer. The constructor allocates native memory through Module1 and stores what bdr
 * returns. CleanUp hands that pointer to bdq, then to delete, and clears the field.
 */
namespace NorsaLin.Common.MeshWrapper
{
	internal  class TriangleMeshesWrapper : System.Collections.Generic.IEnumerable< NorsaLin.Common.MeshWrapper.TriangleMeshWrapper >
		,System.IDisposable
	{
		private System.Collections.Generic.List< NorsaLin.Common.MeshWrapper.TriangleMeshWrapper > m_list;

		protected unsafe CMeshDLL.tTriMeshVector* m_instance;

		internal unsafe CMeshDLL.tTriMeshVector* Instance
		{
			get
			{
				return this.m_instance;
			}
		}

    	protected unsafe  void CleanUp()
		{
			CMeshDLL.tTriMeshVector* par__tmp = m_instance;
			// After the first call m_instance is null, so a second CleanUp or Dispose skips the
			// native release.
			if( par__tmp != null )
			{
				CMeshDLL.tTriMeshVector* __temp = par__tmp;
				NorsaLin.Common.MeshWrapper.Module1.bdq( __temp );
				NorsaLin.Common.MeshWrapper.Module1.delete( __temp );
				// Clearing the field makes Instance return null once the native vector is
				// released.
				this.m_instance = null;
			}

		}

		public unsafe TriangleMeshesWrapper()
		{
			CMeshDLL.tTriMeshVector* par__temp_0 = (CMeshDLL.tTriMeshVector*)NorsaLin.Common.MeshWrapper.Module1.@new( (ulong)(16ul) );
			// Both branches set this flag, so it stays false only if bdr throws. In that case the
			// finally block deletes the raw allocation.
			bool m__new__NorsaLin_Common_MeshWrapper_TriangleMeshesWrapper__TriangleMeshesWrapper_d__hresult_0 = false;
			CMeshDLL.tTriMeshVector* tempconstr;
			try
			{
				if( par__temp_0 != null )
				{
					tempconstr = NorsaLin.Common.MeshWrapper.Module1.bdr( par__temp_0 );
					m__new__NorsaLin_Common_MeshWrapper_TriangleMeshesWrapper__TriangleMeshesWrapper_d__hresult_0 = true;
				}
				else
				{
					// When @new returns null, bdr is never called and m_instance ends up null.
					tempconstr = null;
					m__new__NorsaLin_Common_MeshWrapper_TriangleMeshesWrapper__TriangleMeshesWrapper_d__hresult_0 = true;
				}


			}
			finally
			{
				if( ! m__new__NorsaLin_Common_MeshWrapper_TriangleMeshesWrapper__TriangleMeshesWrapper_d__hresult_0 )
					NorsaLin.Common.MeshWrapper.Module1.delete( par__temp_0 );
			}

			this.m_instance = tempconstr;
			// The list starts empty and nothing here fills it from the native vector, so Count is
			// 0 right after construction.
			m_list = new System.Collections.Generic.List<NorsaLin.Common.MeshWrapper.TriangleMeshWrapper>();

		}

		private void __finalizer()
		{
			CleanUp();

		}

		private void __finalize()
		{
			CleanUp();

		}

		public virtual  int Count
		{
			get
			{
				return m_list.Count;
			}
		}

		public   NorsaLin.Common.MeshWrapper.TriangleMeshWrapper this[int index]
		{
			get
			{
				// With Count 3, index 3 or -1 throws ArgumentOutOfRangeException with no message.
				if( index >= 0 && index < m_list.Count )
				{
					return m_list[index];
				}
				else
				{
					throw new System.ArgumentOutOfRangeException();
				}
			}
		}

		public virtual System.Collections.IEnumerator GetEnumerator2()
		{
			return m_list.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return GetEnumerator2();
		}


		public virtual System.Collections.Generic.IEnumerator<NorsaLin.Common.MeshWrapper.TriangleMeshWrapper> GetEnumerator()
		{
			// List's enumerator throws if m_list changes while it is iterating.
			return (System.Collections.Generic.IEnumerator<NorsaLin.Common.MeshWrapper.TriangleMeshWrapper>)( (System.Collections.Generic.IEnumerator<TriangleMeshWrapper> )m_list.GetEnumerator() );
		}

		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool A_0)
		{
			// The public Dispose passes true. A false argument goes through __finalize, which runs
			// the same CleanUp.
			if( A_0 )
			{
				this.CleanUp();
			}
			else
			{
				__finalize();
			}

		}

		public void Dispose()
		{
			Dispose( true );
			System.GC.SuppressFinalize( this );
		}

	}
}
