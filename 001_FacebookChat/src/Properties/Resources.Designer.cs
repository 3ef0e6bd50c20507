using System.Drawing;
using System.Resources;

namespace FacebookChat.Properties
{
    /// <summary>
    /// The emoticon and bullet images of the chat window, from Resources.resx.
    /// </summary>
    public class Resources
    {
        static ResourceManager resourceManager;

        public static ResourceManager ResourceManager
        {
            get
            {
                if (resourceManager == null)
                    resourceManager = new ResourceManager("FacebookChat.Properties.Resources", typeof(Resources).Assembly);
                return resourceManager;
            }
        }

        public static Bitmap smile { get { return (Bitmap)ResourceManager.GetObject("smile"); } }
        public static Bitmap grin { get { return (Bitmap)ResourceManager.GetObject("grin"); } }
        public static Bitmap wink { get { return (Bitmap)ResourceManager.GetObject("wink"); } }
        public static Bitmap gasp { get { return (Bitmap)ResourceManager.GetObject("gasp"); } }
        public static Bitmap tongue { get { return (Bitmap)ResourceManager.GetObject("tongue"); } }
        public static Bitmap kiki { get { return (Bitmap)ResourceManager.GetObject("kiki"); } }
        public static Bitmap kiss { get { return (Bitmap)ResourceManager.GetObject("kiss"); } }
        public static Bitmap glasses { get { return (Bitmap)ResourceManager.GetObject("glasses"); } }
        public static Bitmap confused { get { return (Bitmap)ResourceManager.GetObject("confused"); } }
        public static Bitmap curlylips { get { return (Bitmap)ResourceManager.GetObject("curlylips"); } }
        public static Bitmap grumpy { get { return (Bitmap)ResourceManager.GetObject("grumpy"); } }
        public static Bitmap unsure { get { return (Bitmap)ResourceManager.GetObject("unsure"); } }
        public static Bitmap frown { get { return (Bitmap)ResourceManager.GetObject("frown"); } }
        public static Bitmap cry { get { return (Bitmap)ResourceManager.GetObject("cry"); } }
        public static Bitmap squint { get { return (Bitmap)ResourceManager.GetObject("squint"); } }
        public static Bitmap heart { get { return (Bitmap)ResourceManager.GetObject("heart"); } }
        public static Bitmap angel { get { return (Bitmap)ResourceManager.GetObject("angel"); } }
        public static Bitmap devil { get { return (Bitmap)ResourceManager.GetObject("devil"); } }
        public static Bitmap shark { get { return (Bitmap)ResourceManager.GetObject("shark"); } }
        public static Bitmap robot { get { return (Bitmap)ResourceManager.GetObject("robot"); } }
        public static Bitmap penguin { get { return (Bitmap)ResourceManager.GetObject("penguin"); } }
        public static Bitmap sunglasses { get { return (Bitmap)ResourceManager.GetObject("sunglasses"); } }
        public static Bitmap bullet { get { return (Bitmap)ResourceManager.GetObject("bullet"); } }
    }
}
