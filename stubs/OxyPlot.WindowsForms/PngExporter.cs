// Stand-in of OxyPlot.WindowsForms.PngExporter for the terrain-profile form's PNG export:
// renders the model into a Bitmap of Width x Height pixels and saves it as PNG.
using System.Drawing;
using System.IO;

namespace OxyPlot.WindowsForms
{
    public class PngExporter : IExporter
    {
        public int Width { get; set; } = 700;
        public int Height { get; set; } = 400;

        public void Export(IPlotModel model, Stream stream)
        {
            using (var bmp = new Bitmap(Width, Height))
            {
                using (var g = Graphics.FromImage(bmp))
                {
                    g.Clear(model.Background.IsVisible() ? GraphicsRenderContext.ToColor(model.Background) : Color.White);
                    model.Update(true);
                    model.Render(new GraphicsRenderContext(g), new OxyRect(0, 0, Width, Height));
                }
                bmp.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
            }
        }
    }
}
