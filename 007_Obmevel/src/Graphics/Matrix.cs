/*
 * Holds a 2D affine transform as six floats, where a point (x, y) maps to (x*M11 + y*M21 +
 * OffsetX, x*M12 + y*M22 + OffsetY). Every transform operation builds a small matrix and folds it
 * into this one through Multiply, whose MatrixOrder decides whether the new transform runs before
 * or after the existing one; the overloads without an order use Prepend. Operations change the
 * instance in place. It also converts to and from text and to and from the GDI+ matrix, and
 * compares by exact element values.
 */
using System;

namespace Obmevel.Graphics
{
    /// <summary>
    /// 变换矩阵
    /// </summary>
    public class Matrix
    {
        /// <summary>
        /// 构造函数
        /// </summary>
        public Matrix() : this(1.0f, 0.0f, 0.0f, 1.0f, 0.0f, 0.0f)
        {
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        public Matrix(float m11, float m12, float m21, float m22, float offsetX, float offsetY)
        {
            this.M11 = m11;
            this.M12 = m12;
            this.M21 = m21;
            this.M22 = m22;
            this.OffsetX = offsetX;
            this.OffsetY = offsetY;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="m"></param>
        public Matrix(System.Drawing.Drawing2D.Matrix m)
        {
            // The GDI+ Elements array lists m11, m12, m21, m22, dx and dy in that order, matching
            // this class's fields one to one.
            float[] e = m.Elements;
            this.M11 = e[0];
            this.M12 = e[1];
            this.M21 = e[2];
            this.M22 = e[3];
            this.OffsetX = e[4];
            this.OffsetY = e[5];
        }

        /// <summary>
        /// M11
        /// </summary>
        public float M11 { get; set; }
        /// <summary>
        /// M12
        /// </summary>
        public float M12 { get; set; }
        /// <summary>
        /// M21
        /// </summary>
        public float M21 { get; set; }
        /// <summary>
        /// M22
        /// </summary>
        public float M22 { get; set; }
        /// <summary>
        /// OffsetX
        /// </summary>
        public float OffsetX { get; set; }
        /// <summary>
        /// OffsetY
        /// </summary>
        public float OffsetY { get; set; }

        /// <summary>
        /// 获取一个标识
        /// </summary>
        public static Matrix Identity
        {
            // A new instance is returned on each read, so changing the result never affects later
            // Identity values.
            get { return new Matrix(1.0f, 0.0f, 0.0f, 1.0f, 0.0f, 0.0f); }
        }

        /// <summary>
        /// 是否为标识
        /// </summary>
        public bool IsIdentity
        {
            // Elements are compared exactly with no tolerance, so a matrix that is identity only
            // up to float rounding, such as one rotated and then rotated back, may report false.
            get { return (M11 == 1.0f && M12 == 0.0f && M21 == 0.0f && M22 == 1.0f && OffsetX == 0.0f && OffsetY == 0.0f); }
        }
        /// <summary>
        /// 重设
        /// </summary>
        public void Reset()
        {
            M11 = 1.0f;
            M12 = 0.0f;
            M21 = 0.0f;
            M22 = 1.0f;
            OffsetX = 0.0f;
            OffsetY = 0.0f;
        }
        /// <summary>
        /// 将当前矩阵乘以指定矩阵（即当前矩阵右乘指定矩阵）
        /// </summary>
        public void Multiply(Matrix matrix)
        {
            // The one-argument form prepends: the given matrix's transform is applied to points
            // before this matrix's existing transform.
            Multiply(matrix, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 将当前矩阵乘以指定矩阵
        /// </summary>
        public void Multiply(Matrix matrix, MatrixOrder order)
        {
            if (matrix == null)
            {
                throw new ArgumentNullException("matrix");
            }
            float a, b, c, d, e, f, g, h, i, j, k, l;
            // Append computes this × matrix, so a point goes through the current transform first
            // and then the given one; Prepend computes matrix × this, the reverse. Example: this =
            // translate(5, 0), matrix = scale(2, 2); Append gives OffsetX = 5*2 = 10, so (0, 0)
            // maps to (10, 0), while Prepend gives OffsetX = 5, so (0, 0) maps to (5, 0).
            if (order == MatrixOrder.Append)
            {
                a = this.M11;
                b = this.M12;
                c = this.M21;
                d = this.M22;
                e = this.OffsetX;
                f = this.OffsetY;
                g = matrix.M11;
                h = matrix.M12;
                i = matrix.M21;
                j = matrix.M22;
                k = matrix.OffsetX;
                l = matrix.OffsetY;
            }
            else
            {
                a = matrix.M11;
                b = matrix.M12;
                c = matrix.M21;
                d = matrix.M22;
                e = matrix.OffsetX;
                f = matrix.OffsetY;
                g = this.M11;
                h = this.M12;
                i = this.M21;
                j = this.M22;
                k = this.OffsetX;
                l = this.OffsetY;
            }
            // All twelve inputs are copied into locals before any field is written, so the
            // products use the old values even when matrix is this same instance.
            this.M11 = a * g + b * i;
            this.M12 = a * h + b * j;
            this.M21 = c * g + d * i;
            this.M22 = c * h + d * j;
            // The offset row sends the first matrix's offsets through the second's linear part and
            // then adds the second's offsets, which is why the order matters for translations.
            this.OffsetX = e * g + f * i + k;
            this.OffsetY = e * h + f * j + l;
        }
        /// <summary>
        /// 按指定水平维度和垂直维度平移（平移）此 Matrix
        /// </summary>
        public void Translate(float offsetX, float offsetY)
        {
            Translate(offsetX, offsetY, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序将指定水平维度和垂直维度平移（平移）此 Matrix
        /// </summary>
        public void Translate(float offsetX, float offsetY, MatrixOrder order)
        {
            Matrix m = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, offsetX, offsetY);
            this.Multiply(m, order);
        }
        /// <summary>
        /// 将此 Matrix 绕原点旋转指定角度
        /// </summary>
        public void Rotate(float angle)
        {
            Rotate(angle, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序将此 Matrix 绕原点旋转指定角度
        /// </summary>
        public void Rotate(float angle, MatrixOrder order)
        {
            // Angle is in degrees. The rotation maps (1, 0) to (cos, sin) and (0, 1) to (-sin,
            // cos); at 90 degrees (1, 0) goes to about (0, 1).
            double deg = angle * Math.PI / 180.0;
            float rcos = (float)Math.Cos(deg);
            float rsin = (float)Math.Sin(deg);
            Matrix m = new Matrix(rcos, rsin, -rsin, rcos, 0.0f, 0.0f);
            this.Multiply(m, order);
        }
        /// <summary>
        /// 将此 Matrix 围绕指定点旋转指定角度
        /// </summary>
        public void RotateAt(float angle, Point center)
        {
            RotateAt(angle, center, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序将此 Matrix 围绕指定点旋转指定角度
        /// </summary>
        public void RotateAt(float angle, Point center, MatrixOrder order)
        {
            if (center == null)
            {
                throw new ArgumentNullException("center");
            }
            double deg = angle * Math.PI / 180.0;
            float rcos = (float)Math.Cos(deg);
            float rsin = (float)Math.Sin(deg);

            Matrix m1 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, -center.X, -center.Y);
            Matrix m2 = new Matrix(rcos, rsin, -rsin, rcos, 0.0f, 0.0f);
            Matrix m3 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, center.X, center.Y);
            // Appending translate(-center), the rotation and translate(center) gives a rotation
            // that leaves the center point fixed; only that combined matrix is then merged with
            // this one in the requested order.
            m1.Multiply(m2, MatrixOrder.Append);
            m1.Multiply(m3, MatrixOrder.Append);
            this.Multiply(m1, order);
        }
        /// <summary>
        /// 按指定的水平和垂直缩放系数缩放此 Matrix
        /// </summary>
        public void Scale(float scaleX, float scaleY)
        {
            Scale(scaleX, scaleY, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序缩放（缩放）此 Matrix
        /// </summary>
        public void Scale(float scaleX, float scaleY, MatrixOrder order)
        {
            Matrix m = new Matrix(scaleX, 0.0f, 0.0f, scaleY, 0.0f, 0.0f);
            this.Multiply(m, order);
        }
        /// <summary>
        /// 按指定的水平和垂直缩放比缩放此 Matrix，在指定点处缩放
        /// </summary>
        public void ScaleAt(float scaleX, float scaleY, Point center)
        {
            ScaleAt(scaleX, scaleY, center, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序和指定方向从给定点缩放此 Matrix
        /// </summary>
        public void ScaleAt(float scaleX, float scaleY, Point center, MatrixOrder order)
        {
            if (center == null)
            {
                throw new ArgumentNullException("center");
            }
            Matrix m1 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, -center.X, -center.Y);
            Matrix m2 = new Matrix(scaleX, 0.0f, 0.0f, scaleY, 0.0f, 0.0f);
            Matrix m3 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, center.X, center.Y);
            // Same translate, transform, translate-back pattern as RotateAt, so the center stays
            // fixed while other points move away from or toward it by the scale factors.
            m1.Multiply(m2, MatrixOrder.Append);
            m1.Multiply(m3, MatrixOrder.Append);
            this.Multiply(m1, order);
        }
        /// <summary>
        /// 对此 Matrix 应用指定的剪切向量
        /// </summary>
        public void Shear(float shearX, float shearY)
        {
            Shear(shearX, shearY, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序对 Matrix 应用指定的剪切向量
        /// </summary>
        public void Shear(float shearX, float shearY, MatrixOrder order)
        {
            // shearX sits in M21 and shearY in M12, so x' = x + y*shearX and y' = x*shearY + y; a
            // shear of (1, 0) moves (0, 1) to (1, 1).
            Matrix m = new Matrix(1.0f, shearY, shearX, 1, 0.0f, 0.0f);
            this.Multiply(m, order);
        }
        /// <summary>
        /// 按以指定点为中心的指定水平和垂直系数剪切此 Matrix
        /// </summary>
        public void ShearAt(float shearX, float shearY, Point center)
        {
            ShearAt(shearX, shearY, center, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定顺序和指定方向以指定点为中心剪切此 Matrix
        /// </summary>
        public void ShearAt(float shearX, float shearY, Point center, MatrixOrder order)
        {
            if (center == null)
            {
                throw new ArgumentNullException("center");
            }
            Matrix m1 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, -center.X, -center.Y);
            Matrix m2 = new Matrix(1.0f, shearY, shearX, 1.0f, 0.0f, 0.0f);
            Matrix m3 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, center.X, center.Y);
            // Uses the same element placement as Shear, wrapped in moves to and from the center so
            // the center point stays fixed.
            m1.Multiply(m2, MatrixOrder.Append);
            m1.Multiply(m3, MatrixOrder.Append);
            this.Multiply(m1, order);
        }
        /// <summary>
        /// 对当前矩阵应用指定偏移量的斜切变换
        /// </summary>
        public void Skew(float skewX, float skewY)
        {
            Skew(skewX, skewY, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定的顺序对当前矩阵应用指定偏移量这的斜切变换
        /// </summary>
        public void Skew(float skewX, float skewY, MatrixOrder order)
        {
            // Skew angles are degrees turned into shear factors through tan: skewX 45 gives bx of
            // about 1, so x' is about x + y. Near 90 degrees tan grows without bound, so the
            // factors become very large.
            double angleX = skewX * Math.PI / 180.0;
            double angleY = skewY * Math.PI / 180.0;
            float bx = (float)Math.Tan(angleX);
            float cy = (float)Math.Tan(angleY);
            Matrix m = new Matrix(1.0f, cy, bx, 1.0f, 0.0f, 0.0f);
            this.Multiply(m, order);
        }
        /// <summary>
        /// 围绕指定的中心点对当前矩阵应用指定偏移量这的斜切变换
        /// </summary>
        public void SkewAt(float skewX, float skewY, Point center)
        {
            SkewAt(skewX, skewY, center, MatrixOrder.Prepend);
        }
        /// <summary>
        /// 按指定的顺序，围绕指定的中心点对当前矩阵应用指定偏移量这的斜切变换
        /// </summary>
        public void SkewAt(float skewX, float skewY, Point center, MatrixOrder order)
        {
            if (center == null)
            {
                throw new ArgumentNullException("center");
            }
            double angleX = skewX * Math.PI / 180.0;
            double angleY = skewY * Math.PI / 180.0;
            float bx = (float)Math.Tan(angleX);
            float cy = (float)Math.Tan(angleY);
            Matrix m1 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, -center.X, -center.Y);
            Matrix m2 = new Matrix(1.0f, cy, bx, 1.0f, 0.0f, 0.0f);
            Matrix m3 = new Matrix(1.0f, 0.0f, 0.0f, 1.0f, center.X, center.Y);
            m1.Multiply(m2, MatrixOrder.Append);
            m1.Multiply(m3, MatrixOrder.Append);
            this.Multiply(m1, order);
        }
        /// <summary>
        /// 使用此矩阵对指定的点应用变换
        /// </summary>
        public Point TransformPoint(float x, float y)
        {
            // Row-vector convention: x feeds M11 and M12, y feeds M21 and M22, and the offsets are
            // added last.
            float xx = x * this.M11 + y * this.M21 + this.OffsetX;
            float yy = x * this.M12 + y * this.M22 + this.OffsetY;
            return new Point(xx, yy);
        }
        /// <summary>
        /// 克隆当前对象并返回同值的新对象
        /// </summary>
        /// <returns></returns>
        public Matrix Clone()
        {
            // Returns an independent copy; because every operation changes the matrix in place,
            // clone before transforming a matrix that other code also holds.
            return new Matrix(this.M11, this.M12, this.M21, this.M22, this.OffsetX, this.OffsetY);
        }

        /// <summary>
        /// 获得当前对象的哈希码
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // XOR of the six element hashes; swapping two elements, such as M12 and M21, gives the
            // same hash.
            return this.M11.GetHashCode() ^ this.M12.GetHashCode() ^ this.M21.GetHashCode() ^ this.M22.GetHashCode() ^ this.OffsetX.GetHashCode() ^ this.OffsetY.GetHashCode();
        }
        /// <summary>
        /// 判定与指定比较对象是否相等
        /// </summary>
        /// <param name="obj">比较对象</param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (object.ReferenceEquals(obj, this))
            {
                return true;
            }
            // Only another Matrix can be equal, and all six elements must match exactly.
            if (obj is Matrix)
            {
                Matrix m = (Matrix)obj;
                if (this.M11 == m.M11 && this.M12 == m.M12 && this.M21 == m.M21 && this.M22 == m.M22 && this.OffsetX == m.OffsetX && this.OffsetY == m.OffsetY)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// 根据当前矩阵的各元素值组织出描述字符串
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Writes the six elements in constructor order, separated by ", ", each through
            // Converter.ToString with 3 as its second argument; Parse reads parts back in this
            // same order.
            return new Obmevel.Utils.CharBuffer() { Obmevel.Utils.Converter.ToString(this.M11, 3), ", ", Obmevel.Utils.Converter.ToString(this.M12, 3), ", ", Obmevel.Utils.Converter.ToString(this.M21, 3), ", ", Obmevel.Utils.Converter.ToString(this.M22, 3), ", ", Obmevel.Utils.Converter.ToString(this.OffsetX, 3), ", ", Obmevel.Utils.Converter.ToString(this.OffsetY, 3) }.ToString();
        }
        /// <summary>
        /// 从描述字符串解析构建当前类实例
        /// </summary>
        /// <param name="s">描述字符串<paramref name="s"/></param>
        /// <returns></returns>
        public static Matrix Parse(string s)
        {
            // Null or empty text throws ArgumentException. Fewer than six parts from
            // Converter.Split makes the indexing throw, a part Convert.ToSingle cannot read throws
            // FormatException, and parts after the sixth are ignored.
            if (string.IsNullOrEmpty(s))
            {
                throw new System.ArgumentException("s");
            }
            string[] parts = Obmevel.Utils.Converter.Split(s);
            float m11 = Convert.ToSingle(parts[0], Obmevel.Utils.Converter.NumberFormatInfo);
            float m12 = Convert.ToSingle(parts[1], Obmevel.Utils.Converter.NumberFormatInfo);
            float m21 = Convert.ToSingle(parts[2], Obmevel.Utils.Converter.NumberFormatInfo);
            float m22 = Convert.ToSingle(parts[3], Obmevel.Utils.Converter.NumberFormatInfo);
            float dx = Convert.ToSingle(parts[4], Obmevel.Utils.Converter.NumberFormatInfo);
            float dy = Convert.ToSingle(parts[5], Obmevel.Utils.Converter.NumberFormatInfo);
            return new Matrix(m11, m12, m21, m22, dx, dy);
        }
        /// <summary>
        /// 绑定生成平台本地相关类的同类实例
        /// </summary>
        /// <param name="platform">平台类型</param>
        /// <returns></returns>
        public virtual object ToNative(Native.Platform platform)
        {
            // Only GDIPlus gives a native object, built new on each call; Other and any other
            // value return null.
            switch (platform)
            {
                case Native.Platform.GDIPlus:
                    return new System.Drawing.Drawing2D.Matrix(this.M11, this.M12, this.M21, this.M22, this.OffsetX, this.OffsetY);
                case Native.Platform.Other:
                    break;
                default:
                    break;
            }
            return null;
        }
    }
}
