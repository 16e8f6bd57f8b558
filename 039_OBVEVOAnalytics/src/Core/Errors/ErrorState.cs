/*
 * Holds a single ErrorResponse in a settable property, with no checks and null until assigned.
 */
using AuthErrorModels;

namespace Core.Errors {
    internal class ErrorState {
        private ErrorResponse error1;

        public ErrorResponse error {
            get { return this.error1; }
            set { this.error1 = value; }
        }
    }
}
