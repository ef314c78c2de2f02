// Stand-in for XNA's Storage namespace (the console's storage devices), which MonoGame doesn't
// have. The one device is a folder on disk: each container is a folder named after it under
// <local application data>/SavedGames, so saves and achievements stay across restarts. The
// asynchronous calls finish at once and hand back a completed result whose wait handle is set.
// Disposing a container closes the files it opened, left open or not.
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;

namespace Microsoft.Xna.Framework.Storage
{
    public sealed class StorageDevice
    {
        public static IAsyncResult BeginShowSelector(PlayerIndex player, AsyncCallback callback, object state)
        {
            return Completed(new StorageDevice(), callback, state);
        }

        public static StorageDevice EndShowSelector(IAsyncResult result)
        {
            return ((Task<StorageDevice>)result).Result;
        }

        public IAsyncResult BeginOpenContainer(string displayName, AsyncCallback callback, object state)
        {
            return Completed(new StorageContainer(displayName), callback, state);
        }

        public StorageContainer EndOpenContainer(IAsyncResult result)
        {
            return ((Task<StorageContainer>)result).Result;
        }

        static IAsyncResult Completed<T>(T value, AsyncCallback callback, object state)
        {
            TaskCompletionSource<T> source = new TaskCompletionSource<T>(state);
            source.SetResult(value);
            if (callback != null) { callback(source.Task); }
            return source.Task;
        }
    }

    public class StorageContainer : IDisposable
    {
        readonly string root;
        readonly List<Stream> opened = new List<Stream>();

        public string DisplayName { get; private set; }

        internal StorageContainer(string displayName)
        {
            DisplayName = displayName;
            root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData, Environment.SpecialFolderOption.Create), "SavedGames", displayName);
            Directory.CreateDirectory(root);
        }

        public void CreateDirectory(string directory)
        {
            Directory.CreateDirectory(Path.Combine(root, directory));
        }

        public Stream OpenFile(string file, FileMode mode)
        {
            Stream stream = File.Open(Path.Combine(root, file), mode);
            opened.Add(stream);
            return stream;
        }

        public void Dispose()
        {
            foreach (Stream stream in opened)
                stream.Dispose();
            opened.Clear();
        }
    }
}
