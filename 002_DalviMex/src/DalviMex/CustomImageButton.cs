/*
 * Swaps a PictureBox's displayed image between two settable images. The designer part wires
 * MouseHover and MouseLeave to the handlers below: the hover image is copied in when the pointer
 * rests on the control, and the normal image is copied back when it leaves.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DalviMex
{
    public partial class CustomImageButton : PictureBox
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public CustomImageButton()
        {
            InitializeComponent();

        }

       
        public System.Drawing.Image ImageNormal
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => normalImage;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => normalImage = value;
        }

        public System.Drawing.Image ImageHover
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => hoverImage;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => hoverImage = value;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CustomImageButton_MouseHover(object sender, EventArgs e)
        {
            // Assigns whatever is stored, so with no hover image set the control shows nothing
            // while hovered.
            this.Image = hoverImage;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CustomImageButton_MouseLeave(object sender, EventArgs e)
        {
            this.Image = normalImage;
        }
    }
}
