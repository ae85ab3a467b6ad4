/*
 * Textures and load states live in two dictionaries that are read and written only under a lock on
 * _status, because loads on pool threads write them while the creating thread reads. A path's
 * status entry decides whether a load is queued, and its texture entry decides what the indexer
 * returns. ImageLoaded carries no path, so a listener reads through the indexer again.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using Microsoft.DirectX.Direct3D;

namespace BriteTra.Visuals {
    /// <summary>
    /// Thumbnail textures by file path. EnsurePresent loads a missing one on the thread pool and
    /// raises ImageLoaded on the thread that created the cache once it is ready; until then the
    /// indexer gives LoadingIcon. A file that cannot be read is tried again on the next request.
    /// </summary>
    public class ImageCache {
        private const int ThumbnailSize = 128;

        private Device _device;
        /// <summary>
        /// When the creating thread has no context, a plain SynchronizationContext posts the event
        /// to the thread pool instead.
        /// </summary>
        private SynchronizationContext _context = SynchronizationContext.Current ?? new SynchronizationContext();
        private Dictionary<string, Texture> _textures = new Dictionary<string, Texture>();
        private Dictionary<string, CacheStatus> _status = new Dictionary<string, CacheStatus>();
        private Texture _loadingIcon;

        public event EventHandler ImageLoaded;

        public ImageCache(Device device) {
            _device = device;
            // ThumbnailSize / 4 makes the placeholder a 32 by 32 silver square.
            using (Bitmap icon = new Bitmap(ThumbnailSize / 4, ThumbnailSize / 4)) {
                using (Graphics g = Graphics.FromImage(icon)) g.Clear(Color.Silver);
                _loadingIcon = Texture.FromBitmap(device, icon, Usage.None, Pool.Managed);
            }
        }

        public Texture LoadingIcon {
            get { return _loadingIcon; }
        }

        public Texture this[string path] {
            get {
                lock (_status) {
                    Texture texture;
                    return _textures.TryGetValue(path, out texture) ? texture : _loadingIcon;
                }
            }
        }

        public void EnsurePresent(string path) {
            lock (_status) {
                // A Loading or Present entry stops a second queue for the path; only a failed load
                // removes it.
                if (_status.ContainsKey(path)) return;
                _status[path] = CacheStatus.Loading;
            }
            ThreadPool.QueueUserWorkItem(delegate { Load(path); });
        }

        private void Load(string path) {
            Texture texture;
            try {
                using (MemoryStream stream = new MemoryStream(File.ReadAllBytes(path)))
                using (Image image = Image.FromStream(stream)) {
                    // A 1024x768 image gives scale 0.125 and a 128x96 thumbnail. A 64x48 image
                    // keeps scale 1, so nothing is enlarged. A 2000x5 strip would round to height
                    // 0, which Max raises to 1.
                    float scale = Math.Min(1f, (float)ThumbnailSize / Math.Max(image.Width, image.Height));
                    using (Bitmap thumbnail = new Bitmap(image, Math.Max(1, (int)(image.Width * scale)), Math.Max(1, (int)(image.Height * scale))))
                        texture = Texture.FromBitmap(_device, thumbnail, Usage.None, Pool.Managed);
                }
            } catch (Exception) {
                lock (_status) _status.Remove(path);
                return;
            }
            lock (_status) {
                _textures[path] = texture;
                _status[path] = CacheStatus.Present;
            }
            _context.Post(delegate { if (ImageLoaded != null) ImageLoaded(this, EventArgs.Empty); }, null);
        }
    }
}
