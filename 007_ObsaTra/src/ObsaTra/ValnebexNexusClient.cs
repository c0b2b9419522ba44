/*
 * Wraps a native client handle kept in m_pClient and forwards each query to NativeMethods with
 * that handle. Disposing releases the handle through ReleaseClient, which zeroes the field
 * afterwards. The command-list methods call RetrieveCommandList on every access before reading the
 * cached array.
 */
using System;

namespace ObsaTra
{
    /// <summary>
    /// Client for the Nexus application.
    /// </summary>
    public partial class ValnebexNexusClient : IDisposable
    {
        /// <summary>
        /// Native handle, where IntPtr.Zero means there is no client to release.
        /// </summary>
        private IntPtr m_pClient;
        /// <summary>
        /// Populated by RetrieveCommandList, which both command-list accessors call first.
        /// </summary>
        private string[] m_CommandList;

        private void ReleaseClient()
        {
            IntPtr client = m_pClient;
            if (client != IntPtr.Zero)
            {
                // DestroyClient runs before DeleteClient on the same handle, and both calls are
                // skipped when the handle is zero.
                NativeMethods.DestroyClient(client);
                NativeMethods.DeleteClient(client);
            }
            // Zeroing the field means a second Dispose skips the native calls instead of passing
            // an already released handle.
            m_pClient = IntPtr.Zero;
        }

        public void Disconnect()
        {
            NativeMethods.Disconnect(m_pClient);
        }

        public bool IsConnected()
        {
            return NativeMethods.IsConnected(m_pClient);
        }

        public string[] GetCommandList()
        {
            RetrieveCommandList();
            return m_CommandList;
        }

        public uint GetCommandListCount()
        {
            RetrieveCommandList();
            // If m_CommandList is still null after retrieval, reading Length throws
            // NullReferenceException.
            return (uint)m_CommandList.Length;
        }

        public uint GetFrameCount()
        {
            return NativeMethods.GetFrameCount(m_pClient);
        }

        public double GetFrameRate()
        {
            return NativeMethods.GetFrameRate(m_pClient);
        }

        public uint GetUnlabeledCount()
        {
            return NativeMethods.GetUnlabeledCount(m_pClient);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The native handle is released only on the explicit Dispose path, where disposing
                // is true.
                ReleaseClient();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
