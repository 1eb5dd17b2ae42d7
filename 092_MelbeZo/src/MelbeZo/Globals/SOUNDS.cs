namespace MelbeZo.Globals
{
    public static class SOUNDS
    {
        public static void ProduceBeepSound()
        {
            System.Media.SystemSounds.Beep.Play();
        }
    }
}
