/*
 * Computes a 32-bit FNV-1a hash over a string's UTF-16 chars; null yields 0, while an empty string
 * yields the offset basis 2166136261.
 */
namespace App.Core2;



internal sealed class Fnv1aHasher

    {

        internal static uint Hash(string text)

        {

            var hash = default(uint);



            if (text != null)

            {

                hash = 2166136261U;

                for (int index = 0, last = text.Length - 1; index <= last; index++)

                {

                    hash = (text[index] ^ hash) * 16777619U;

                }

            }



            return hash;

        }

    }
