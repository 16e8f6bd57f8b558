/*
 * Keeps TableDefinition nodes as a singly linked list starting at Head and finds one by walking
 * Next until GetName equals the given name.
 */
namespace App.Core2;



public class NodeRegistry

    {

        internal global::App.Schema.TableDefinition Head;



        public global::App.Schema.TableDefinition Find(string name)

        {

            for (var node = Head; node != null; node = node.Next)

            {

                if (node.GetName() == name)

                {

                    return node;

                }

            }



            // No match, or an empty list, gives null; with duplicate names the node nearest Head
            // wins.
            return null;

        }

    }
