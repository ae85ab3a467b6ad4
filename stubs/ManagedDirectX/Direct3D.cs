/*
 * STAND-IN for Managed DirectX (Microsoft.DirectX, Microsoft.DirectX.Direct3D), a renderer these
 * machines lack; not part of the product. Only the members the folder browser calls. A Device
 * draws into a bitmap the size of its window: DrawPrimitives maps the vertices of the stream
 * source through World * View * Projection to pixels and fills their outline with the vertex
 * colour, or draws the set texture's bitmap over it; Font.DrawText draws with GDI+; Present shows
 * the bitmap on the window, which repaints the last frame when Windows Forms asks it to.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Microsoft.DirectX
{
    public struct Matrix
    {
        private float[,] _m;

        private float[,] M { get { return _m ?? (_m = new float[4, 4]); } }

        public static Matrix Identity
        {
            get { return Scaling(1, 1, 1); }
        }

        public static Matrix Scaling(float x, float y, float z)
        {
            Matrix m = new Matrix();
            m.M[0, 0] = x; m.M[1, 1] = y; m.M[2, 2] = z; m.M[3, 3] = 1;
            return m;
        }

        public static Matrix Translation(float x, float y, float z)
        {
            Matrix m = Identity;
            m.M[3, 0] = x; m.M[3, 1] = y; m.M[3, 2] = z;
            return m;
        }

        /// <summary>
        /// Left-handed orthographic projection: the width and height centred on the origin become
        /// -1 to 1.
        /// </summary>
        public static Matrix OrthoLH(float width, float height, float znearPlane, float zfarPlane)
        {
            Matrix m = Scaling(2 / width, 2 / height, 1 / (zfarPlane - znearPlane));
            m.M[3, 2] = znearPlane / (znearPlane - zfarPlane);
            return m;
        }

        public static Matrix operator *(Matrix left, Matrix right)
        {
            Matrix m = new Matrix();
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    for (int k = 0; k < 4; k++)
                        m.M[i, j] += left.M[i, k] * right.M[k, j];
            return m;
        }

        internal PointF Transform(float x, float y, float z)
        {
            return new PointF(x * M[0, 0] + y * M[1, 0] + z * M[2, 0] + M[3, 0],
                              x * M[0, 1] + y * M[1, 1] + z * M[2, 1] + M[3, 1]);
        }
    }

    public class GraphicsStream
    {
        internal Array Data;

        public void Write(Array value)
        {
            // Keeps the array itself instead of copying it into buffer memory as Direct3D does, so
            // later changes to the array appear at the next draw.
            Data = value;
        }
    }
}

namespace Microsoft.DirectX.Direct3D
{
    public enum DeviceType { Hardware = 1 }
    public enum CreateFlags { SoftwareVertexProcessing = 32 }
    public enum SwapEffect { Discard = 1 }
    public enum Cull { CounterClockwise = 3 }
    public enum Usage { None = 0, WriteOnly = 8, AutoGenerateMipMap = 1024 }
    public enum Pool { Default = 0, Managed = 1 }
    public enum LockFlags { None = 0 }
    public enum PrimitiveType { TriangleList = 4, TriangleFan = 6 }
    public enum RenderStates { SourceBlend = 19, DestinationBlend = 20 }
    public enum Blend { SourceAlpha = 5, InvSourceAlpha = 6 }
    public enum FontQuality { ClearType = 5 }
    public enum FontWeight { Bold = 700 }

    [Flags]
    public enum VertexFormats { Position = 2, Diffuse = 64, Texture1 = 256 }

    public class PresentParameters
    {
        public Control DeviceWindow;
        public bool Windowed;
        public SwapEffect SwapEffect;
    }

    public class Viewport
    {
        public int Width;
        public int Height;
    }

    public class Transforms
    {
        public Matrix Projection = Matrix.Identity;
        public Matrix View = Matrix.Identity;
        public Matrix World = Matrix.Identity;
    }

    public class RenderStateManager
    {
        public Cull CullMode;
        public bool Lighting;
        public bool ZBufferEnable;
        public bool Clipping;
        public bool AlphaBlendEnable;
    }

    public class Device : IDisposable
    {
        private readonly Control _window;
        private Bitmap _frame, _shown;
        private Graphics _graphics;
        private VertexBuffer _stream;
        private Texture _texture;

        public Device(int adapter, DeviceType deviceType, Control renderWindow, CreateFlags behaviorFlags, params PresentParameters[] presentationParameters)
        {
            _window = renderWindow;
            Transform = new Transforms();
            RenderState = new RenderStateManager();
            _window.Paint += (sender, e) => { lock (this) if (_shown != null) e.Graphics.DrawImageUnscaled(_shown, 0, 0); };
            _window.Resize += (sender, e) =>
            {
                CancelEventArgs args = new CancelEventArgs();
                if (DeviceResizing != null) DeviceResizing(this, args);
            };
        }

        public event EventHandler DeviceLost;
        public event EventHandler DeviceReset;
        public event CancelEventHandler DeviceResizing;

        public Transforms Transform { get; private set; }
        public RenderStateManager RenderState { get; private set; }
        public VertexFormats VertexFormat { get; set; }

        public Viewport Viewport
        {
            get { return new Viewport { Width = Math.Max(_window.ClientSize.Width, 1), Height = Math.Max(_window.ClientSize.Height, 1) }; }
        }

        public void BeginScene()
        {
            Viewport size = Viewport;
            _frame = new Bitmap(size.Width, size.Height);
            _graphics = Graphics.FromImage(_frame);
            _graphics.Clear(Color.Black);
        }

        public void EndScene()
        {
            _graphics.Dispose();
            _graphics = null;
        }

        public void Present()
        {
            lock (this)
            {
                if (_shown != null) _shown.Dispose();
                _shown = _frame;
            }
            _window.Invalidate();
        }

        public void Reset(params PresentParameters[] presentationParameters)
        {
            // The new present parameters are ignored in this stub; Direct3D applies them to the
            // device.
            if (DeviceLost != null) DeviceLost(this, EventArgs.Empty);
            if (DeviceReset != null) DeviceReset(this, EventArgs.Empty);
        }

        public void SetTexture(int stage, Texture texture)
        {
            _texture = texture;
        }

        public void SetStreamSource(int streamNumber, VertexBuffer streamData, int offsetInBytes)
        {
            _stream = streamData;
        }

        /// <summary>
        /// The state and value are ignored in this stub, so blending settings change nothing, while
        /// Direct3D applies them to later draws.
        /// </summary>
        public void SetRenderState(RenderStates state, int value)
        {
        }

        /// <summary>
        /// A fan of n triangles uses n + 2 vertices; a list uses 3 per triangle.
        /// </summary>
        public void DrawPrimitives(PrimitiveType primitiveType, int startVertex, int primitiveCount)
        {
            CustomVertex.PositionColoredTextured[] vertices = (CustomVertex.PositionColoredTextured[])_stream.Stream.Data;
            Matrix m = Transform.World * Transform.View * Transform.Projection;
            Viewport size = Viewport;
            List<PointF[]> shapes = new List<PointF[]>();
            Func<int, int, PointF[]> take = (first, count) => vertices.Skip(first).Take(count).Select(v =>
            {
                PointF p = m.Transform(v.X, v.Y, v.Z);
                return new PointF((p.X + 1) / 2 * size.Width, (1 - p.Y) / 2 * size.Height);
            }).ToArray();
            if (primitiveType == PrimitiveType.TriangleFan)
                shapes.Add(take(startVertex, primitiveCount + 2));
            else
                for (int i = 0; i < primitiveCount; i++)
                    shapes.Add(take(startVertex + 3 * i, 3));

            // Each shape is filled with the first vertex's colour alone, or the texture is
            // stretched over the shape's bounding box with Tu and Tv ignored. Direct3D instead
            // interpolates vertex colours and samples the texture by those coordinates.
            foreach (PointF[] shape in shapes.Where(s => s.Length >= 3))
            {
                if (_texture != null)
                {
                    RectangleF bounds = RectangleF.FromLTRB(shape.Min(p => p.X), shape.Min(p => p.Y), shape.Max(p => p.X), shape.Max(p => p.Y));
                    _graphics.DrawImage(_texture.Bitmap, bounds);
                }
                else
                {
                    using (SolidBrush brush = new SolidBrush(Color.FromArgb(vertices[startVertex].Color)))
                        _graphics.FillPolygon(brush, shape);
                }
            }
        }

        internal Graphics Graphics
        {
            get { return _graphics; }
        }

        /// <summary>
        /// An empty body: nothing is released here, unlike Direct3D, which releases the device.
        /// </summary>
        public void Dispose()
        {
        }
    }

    public class CustomVertex
    {
        public struct PositionColoredTextured
        {
            public float X, Y, Z;
            public int Color;
            public float Tu, Tv;

            public const VertexFormats Format = VertexFormats.Position | VertexFormats.Diffuse | VertexFormats.Texture1;

            public PositionColoredTextured(float xvalue, float yvalue, float zvalue, int c, float u, float v)
            {
                X = xvalue; Y = yvalue; Z = zvalue; Color = c; Tu = u; Tv = v;
            }
        }
    }

    public class VertexBuffer : IDisposable
    {
        internal readonly GraphicsStream Stream = new GraphicsStream();

        public VertexBuffer(Type typeVertexType, int numVerts, Device device, Usage usage, VertexFormats vertexFormat, Pool pool)
        {
        }

        public GraphicsStream Lock(int offsetToLock, int sizeToLock, LockFlags flags)
        {
            return Stream;
        }

        public void Unlock()
        {
        }

        public void Dispose()
        {
        }
    }

    public struct SurfaceDescription
    {
        public int Width;
        public int Height;
    }

    public class Texture : IDisposable
    {
        internal readonly Bitmap Bitmap;

        private Texture(Bitmap bitmap)
        {
            Bitmap = new Bitmap(bitmap);
        }

        public static Texture FromBitmap(Device device, Bitmap bitmap, Usage usage, Pool pool)
        {
            return new Texture(bitmap);
        }

        /// <summary>
        /// The level is ignored here and the full size comes back, whereas Direct3D gives smaller
        /// sizes for each mip level above 0.
        /// </summary>
        public SurfaceDescription GetLevelDescription(int level)
        {
            return new SurfaceDescription { Width = Bitmap.Width, Height = Bitmap.Height };
        }

        public void Dispose()
        {
            Bitmap.Dispose();
        }
    }

    public struct FontDescription
    {
        public string FaceName;
        public int Height;
        public FontQuality Quality;
        public FontWeight Weight;
    }

    public class Sprite
    {
    }

    public class Font : IDisposable
    {
        private readonly Device _device;
        private readonly System.Drawing.Font _font;

        public Font(Device device, FontDescription description)
        {
            _device = device;
            _font = new System.Drawing.Font(description.FaceName, description.Height, description.Weight >= FontWeight.Bold ? FontStyle.Bold : FontStyle.Regular, GraphicsUnit.Pixel);
        }

        public int DrawText(Sprite sprite, string text, int x, int y, int color)
        {
            using (SolidBrush brush = new SolidBrush(Color.FromArgb(color)))
                _device.Graphics.DrawString(text, _font, brush, x, y);
            return _font.Height;
        }

        public void Dispose()
        {
            _font.Dispose();
        }
    }
}
