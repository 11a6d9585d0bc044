/*
 * Checks that a button caption, a Bitmap image and a 16 by 16 protocol icon load from the embedded
 * resources.
 */
using System.Drawing;
using Xunit;

namespace CloudAdmin.Tests
{
    public class ResourcesTests
    {
        [Fact]
        public void StringsImagesAndProtocolIconsLoadFromTheEmbeddedResources()
        {
            Assert.Equal("Cancel", CloudAdminResources.Resources.ButtonCancel);
            Assert.IsType<Bitmap>(CloudAdminResources.Images.add16);
            Assert.Equal(new Size(16, 16), CloudAdminResources.ProtocolImages.RDP.Size);
        }
    }
}
