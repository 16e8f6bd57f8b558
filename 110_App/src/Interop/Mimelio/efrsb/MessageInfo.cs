/*
 * Carries a message's type code as an XML attribute, plus an Other child element, and turns the
 * code into display text. Both public ResolveMessageType overloads funnel into one private lookup,
 * so the mapping lives in a single place. The instance overload uses the MessageType property, and
 * the static overload takes any string. The lookup compares the code against keys fetched from
 * App.Resources.StringTable in a fixed order. It returns the paired text of the first match, or
 * the code itself when none matches.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class MessageInfo {
        private string messageTypeField;
        private Other otherField;

        /// <summary>
        /// Filled from the MessageType attribute; it stays null when the attribute is missing, and
        /// that null is what ResolveMessageType() then hands to the lookup.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string MessageType {
            get => messageTypeField;
            set => messageTypeField = value;
        }

        /// <summary>
        /// Other has no XmlAttribute mark, so it is a child element, and it is null when that
        /// element is absent.
        /// </summary>
        public Other Other {
            get => otherField;
            set => otherField = value;
        }

        /// <summary>
        /// Resolves this instance's own MessageType, so call it only after the property is filled;
        /// before that it passes null to the lookup.
        /// </summary>
        public string ResolveMessageType() => ResolveMessageTypeName(MessageType);

        /// <summary>
        /// Static form for callers that hold only a code string; it gives the same answer as the
        /// instance method for the same code.
        /// </summary>
        public static string ResolveMessageType(string messageType) => ResolveMessageTypeName(messageType);

        /// <summary>
        /// Runs 76 ordered equality checks and returns at the first hit, each check pairing a key
        /// accessor with a result accessor on StringTable. The comparison is string ==, which is
        /// ordinal and case-sensitive. A code that differs only in case or surrounding whitespace
        /// therefore misses every key and falls through unchanged. Every accessor is called afresh
        /// on each invocation, so the cost grows with how far down the list the match sits. If two
        /// keys ever held equal values, only the earlier branch could be reached.
        /// </summary>
        private static string ResolveMessageTypeName(string messageType) {
            // Order matters only when keys collide. Otherwise new pairs can go anywhere before the
            // final return, which must stay last.
            if (messageType == App.Resources.StringTable.bEs())
                return App.Resources.StringTable.YB();
            if (messageType == App.Resources.StringTable.ws())
                return App.Resources.StringTable.Yb();
            if (messageType == App.Resources.StringTable.wt())
                return App.Resources.StringTable.YC();
            if (messageType == App.Resources.StringTable.Xs())
                return App.Resources.StringTable.Yc();
            if (messageType == App.Resources.StringTable.XT())
                return App.Resources.StringTable.YD();
            if (messageType == App.Resources.StringTable.Ya())
                return App.Resources.StringTable.yi();
            if (messageType == App.Resources.StringTable.Xt())
                return App.Resources.StringTable.Yd();
            if (messageType == App.Resources.StringTable.XU())
                return App.Resources.StringTable.YE();
            // Example trace: a code equal to StringTable.bET() fails the first eight checks,
            // matches here on the ninth and returns StringTable.Ye() without reaching the rest,
            // provided it equals none of the earlier keys.
            if (messageType == App.Resources.StringTable.bET())
                return App.Resources.StringTable.Ye();
            if (messageType == App.Resources.StringTable.XV())
                return App.Resources.StringTable.YF();
            if (messageType == App.Resources.StringTable.Xv())
                return App.Resources.StringTable.Yf();
            if (messageType == App.Resources.StringTable.XW())
                return App.Resources.StringTable.YG();
            if (messageType == App.Resources.StringTable.Xw())
                return App.Resources.StringTable.Yg();
            if (messageType == App.Resources.StringTable.XX())
                return App.Resources.StringTable.YH();
            if (messageType == App.Resources.StringTable.Xx())
                return App.Resources.StringTable.Yh();
            // Two different keys, Xx above and XY here, resolve to the same text Yh. The mapping
            // is therefore not one-to-one, and a result cannot be turned back into a single code.
            if (messageType == App.Resources.StringTable.XY())
                return App.Resources.StringTable.Yh();
            if (messageType == App.Resources.StringTable.wU())
                return App.Resources.StringTable.YI();
            if (messageType == App.Resources.StringTable.Xy())
                return App.Resources.StringTable.LocalText619();
            if (messageType == App.Resources.StringTable.XZ())
                return App.Resources.StringTable.bEu();
            if (messageType == App.Resources.StringTable.Xz())
                return App.Resources.StringTable.YJ();
            if (messageType == App.Resources.StringTable.xA())
                return App.Resources.StringTable.bEV();
            if (messageType == App.Resources.StringTable.xa())
                return App.Resources.StringTable.YK();
            if (messageType == App.Resources.StringTable.xB())
                return App.Resources.StringTable.Yk();
            if (messageType == App.Resources.StringTable.xb())
                return App.Resources.StringTable.YL();
            if (messageType == App.Resources.StringTable.bEt())
                return App.Resources.StringTable.bEv();
            if (messageType == App.Resources.StringTable.bEU())
                return App.Resources.StringTable.bEW();
            if (messageType == App.Resources.StringTable.xC())
                return App.Resources.StringTable.Yl();
            if (messageType == App.Resources.StringTable.xc())
                return App.Resources.StringTable.YM();
            if (messageType == App.Resources.StringTable.xD())
                return App.Resources.StringTable.Ym();
            if (messageType == App.Resources.StringTable.xd())
                return App.Resources.StringTable.YN();
            if (messageType == App.Resources.StringTable.xE())
                return App.Resources.StringTable.Yn();
            if (messageType == App.Resources.StringTable.xe())
                return App.Resources.StringTable.YO();
            if (messageType == App.Resources.StringTable.xF())
                return App.Resources.StringTable.Yo();
            if (messageType == App.Resources.StringTable.xf())
                return App.Resources.StringTable.YP();
            if (messageType == App.Resources.StringTable.xG())
                return App.Resources.StringTable.Yp();
            if (messageType == App.Resources.StringTable.xg())
                return App.Resources.StringTable.YQ();
            // Like the Xx and XY pair, xg and xH both map to YQ, so changing either result also
            // affects the other code's display.
            if (messageType == App.Resources.StringTable.xH())
                return App.Resources.StringTable.YQ();
            if (messageType == App.Resources.StringTable.xh())
                return App.Resources.StringTable.Yq();
            if (messageType == App.Resources.StringTable.xi())
                return App.Resources.StringTable.YR();
            if (messageType == App.Resources.StringTable.xJ())
                return App.Resources.StringTable.Yr();
            if (messageType == App.Resources.StringTable.xj())
                return App.Resources.StringTable.YS();
            if (messageType == App.Resources.StringTable.wu())
                return App.Resources.StringTable.bBE();
            if (messageType == App.Resources.StringTable.xK())
                return App.Resources.StringTable.bBe();
            if (messageType == App.Resources.StringTable.xk())
                return App.Resources.StringTable.bEw();
            if (messageType == App.Resources.StringTable.xL())
                return App.Resources.StringTable.YU();
            if (messageType == App.Resources.StringTable.xl())
                return App.Resources.StringTable.Yu();
            if (messageType == App.Resources.StringTable.xM())
                return App.Resources.StringTable.YV();
            if (messageType == App.Resources.StringTable.xm())
                return App.Resources.StringTable.Yv();
            if (messageType == App.Resources.StringTable.xN())
                return App.Resources.StringTable.YW();
            if (messageType == App.Resources.StringTable.xn())
                return App.Resources.StringTable.Yw();
            if (messageType == App.Resources.StringTable.xO())
                return App.Resources.StringTable.YX();
            if (messageType == App.Resources.StringTable.xo())
                return App.Resources.StringTable.Yx();
            if (messageType == App.Resources.StringTable.xP())
                return App.Resources.StringTable.YY();
            if (messageType == App.Resources.StringTable.xp())
                return App.Resources.StringTable.Yy();
            if (messageType == App.Resources.StringTable.xQ())
                return App.Resources.StringTable.YZ();
            if (messageType == App.Resources.StringTable.xq())
                return App.Resources.StringTable.Yz();
            if (messageType == App.Resources.StringTable.xR())
                return App.Resources.StringTable.bEX();
            if (messageType == App.Resources.StringTable.xr())
                return App.Resources.StringTable.ya();
            if (messageType == App.Resources.StringTable.xS())
                return App.Resources.StringTable.yB();
            if (messageType == App.Resources.StringTable.xs())
                return App.Resources.StringTable.yb();
            if (messageType == App.Resources.StringTable.xT())
                return App.Resources.StringTable.yC();
            if (messageType == App.Resources.StringTable.xt())
                return App.Resources.StringTable.yc();
            if (messageType == App.Resources.StringTable.xU())
                return App.Resources.StringTable.yD();
            if (messageType == App.Resources.StringTable.xu())
                return App.Resources.StringTable.bEx();
            if (messageType == App.Resources.StringTable.xV())
                return App.Resources.StringTable.yE();
            if (messageType == App.Resources.StringTable.wV())
                return App.Resources.StringTable.LocalText622();
            if (messageType == App.Resources.StringTable.xv())
                return App.Resources.StringTable.LocalText623();
            if (messageType == App.Resources.StringTable.xW())
                return App.Resources.StringTable.ye();
            if (messageType == App.Resources.StringTable.xw())
                return App.Resources.StringTable.yF();
            if (messageType == App.Resources.StringTable.xX())
                return App.Resources.StringTable.yf();
            if (messageType == App.Resources.StringTable.xx())
                return App.Resources.StringTable.yG();
            if (messageType == App.Resources.StringTable.xY())
                return App.Resources.StringTable.yg();
            if (messageType == App.Resources.StringTable.xy())
                return App.Resources.StringTable.yH();
            if (messageType == App.Resources.StringTable.xZ())
                return App.Resources.StringTable.yh();
            if (messageType == App.Resources.StringTable.xz())
                return App.Resources.StringTable.bEY();
            // Last keyed branch; any mapping added after it still runs before the fallback below.
            if (messageType == App.Resources.StringTable.YA())
                return App.Resources.StringTable.yI();
            // Fallback: a code matching no key is returned as given, so callers get the raw code
            // instead of an exception or empty text.
            return messageType;
        }
    }
}
