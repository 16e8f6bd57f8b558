/*
 * Holds six boolean options in memory behind IFlagSet, and all six start true. CopyFrom copies all
 * six between any two IFlagSet objects. Because OptionsDialog implements the same interface over
 * check boxes, CopyFrom can move values from an OptionSet to the dialog and back.
 */
namespace App.Forms3
{
    public class OptionSet : App.Access.IFlagSet
    {
        private bool option1 = true;
        private bool option2 = true;
        private bool option3 = true;
        private bool option4 = true;
        private bool option5 = true;
        private bool option6 = true;

        public OptionSet()
        {
        }

        /// <summary>
        /// Options 1 and 5 are read through IsEnabled and IsVisible, while their setters keep the
        /// names Option1 and Option5; CopyFrom depends on this pairing.
        /// </summary>
        public bool IsEnabled()
        {
            return this.option1;
        }

        public void Option1(bool value)
        {
            this.option1 = value;
        }

        public bool Option2()
        {
            return this.option2;
        }

        public void Option2(bool value)
        {
            this.option2 = value;
        }

        public bool Option3()
        {
            return this.option3;
        }

        public void Option3(bool value)
        {
            this.option3 = value;
        }

        public bool Option4()
        {
            return this.option4;
        }

        public void Option4(bool value)
        {
            this.option4 = value;
        }

        public bool IsVisible()
        {
            return this.option5;
        }

        public void Option5(bool value)
        {
            this.option5 = value;
        }

        public bool Option6()
        {
            return this.option6;
        }

        public void Option6(bool value)
        {
            this.option6 = value;
        }

        /// <summary>
        /// Passes each getter of source to the matching setter on target. Passing the same object
        /// as both leaves it unchanged, and a null argument throws NullReferenceException.
        /// </summary>
        public static void CopyFrom(App.Access.IFlagSet target, App.Access.IFlagSet source)
        {
            target.Option1(source.IsEnabled());
            target.Option2(source.Option2());
            target.Option3(source.Option3());
            target.Option4(source.Option4());
            target.Option5(source.IsVisible());
            target.Option6(source.Option6());
        }
    }
}
