// Stand-in for the DirectShow filter graph manager (CLSID_FilterGraph with IGraphBuilder, IMediaControl,
// IMediaEventEx). It holds the filters and connections the code asks for and the run state, and
// reports them; it renders no media, so it raises no events and never completes by itself.
using System;
using System.Collections.Generic;

namespace DirectShowLib
{
    public enum FilterState
    {
        Stopped = 0,
        Paused = 1,
        Running = 2
    }

    public class FilterGraph
    {
        private readonly List<string> filters = new List<string>();
        private readonly List<KeyValuePair<string, string>> connections = new List<KeyValuePair<string, string>>();
        private FilterState state = FilterState.Stopped;

        public const int S_OK = 0;

        public IList<string> Filters { get { return filters.AsReadOnly(); } }

        public IList<KeyValuePair<string, string>> Connections { get { return connections.AsReadOnly(); } }

        public FilterState State { get { return state; } }

        public int AddFilter(string name)
        {
            filters.Add(name);
            return S_OK;
        }

        public int RemoveFilter(string name)
        {
            filters.Remove(name);
            connections.RemoveAll(c => c.Key == name || c.Value == name);
            return S_OK;
        }

        public int Connect(string from, string to)
        {
            connections.Add(new KeyValuePair<string, string>(from, to));
            return S_OK;
        }

        public int Run() { state = FilterState.Running; return S_OK; }

        public int Pause() { state = FilterState.Paused; return S_OK; }

        public int Stop() { state = FilterState.Stopped; return S_OK; }

        /// <summary>No media flows, so no event arrives within the timeout.</summary>
        public bool GetEvent(out int eventCode, out int param1, out int param2, int msTimeout)
        {
            eventCode = 0;
            param1 = 0;
            param2 = 0;
            System.Threading.Thread.Sleep(Math.Max(0, msTimeout));
            return false;
        }

        public void Clear()
        {
            state = FilterState.Stopped;
            filters.Clear();
            connections.Clear();
        }
    }
}
