/*
 * Translates a LINQ lambda body into SQL fragments appended to a list in reverse order. Each node
 * adds its right-hand parts first and its left-hand parts last, and the caller reverses the list
 * and joins it. ExtractExpression dispatches on the node kind. Member access becomes a mapped
 * column name, or an inlined value with single quotes doubled for captured variables and
 * constants. In WHERE mode, && adds parentheses and Guid values get braces. In set mode (isSet),
 * && becomes a comma, and Or and != are rejected. Node kinds not matched below add nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using SELRERA.DB.Attributes;

namespace SELRERA.DB.Utilities
{
    public static class ExpressionToSqlConverter
    {
        public static void ExtractExpression(this List<string> body, Expression predicate, bool isSet = false)
        {
            switch (predicate)
            {
                case UnaryExpression unary:
                    UnaryToString(body, unary, isSet);
                    break;
                case BinaryExpression binary:
                    BinaryToString(body, binary, isSet);
                    break;
                case MemberExpression member:
                    MemberToString(body, member, isSet);
                    break;
                case MethodCallExpression expression:
                    MethodCallToString(body, expression, isSet);
                    break;
                case ConstantExpression expression:
                    ConstantToString(body, expression, isSet);
                    break;
            }
        }

        private static void MemberToString(this List<string> body, MemberExpression expression, bool isSet = false)
        {
            // получение и секции where
            switch (expression.Member)
            {
                case PropertyInfo _:
                {
                    // получим информацию об источнике
                    var classType = expression.Member.DeclaringType;
                    var classProp = expression.Member.Name;

                    // A member chain that ends in a constant (a closure object) or in null (a
                    // static member) is a captured value. It is compiled and evaluated now rather
                    // than treated as a column.
                    if (IsCaptured(expression.Expression))
                    {
                        var value = Expression.Lambda(expression).Compile().DynamicInvoke();
                        if (!(value is Guid) || isSet)
                            body.Add(value?.ToString().Replace("'", "''"));
                        else
                            body.Add("{" + value + "}");
                    }
                    // сравниваем источник по аттрибуту
                    else if (classType != null && classType.IsDefined(typeof(MapToTableAttribute), true))
                    {
                        if (((PropertyInfo) expression.Member).IsDefined(typeof(MapToFieldAttribute), true))
                            body.Add(classType.ColumnByPropertyName(classProp));
                        else
                            throw new Exception(
                                $"У свойства {classType.FullName}.{classProp} отсутствует MapToFieldAttribute");
                    }
                    else
                        body.ExtractExpression(expression.Expression, isSet);

                    break;
                }
                // A field is taken as a closure field: the cast requires its source to be a
                // ConstantExpression, whose object holds the captured value.
                case FieldInfo _:
                {
                    // получим информацию об источнике
                    var foundMemberInfo = (FieldInfo) expression.Member;

                    if (!(foundMemberInfo.GetValue(
                                                   ((ConstantExpression) expression.Expression)
                                                  .Value
                                                  ) is Guid) || isSet)
                        body.Add(
                                 foundMemberInfo.GetValue(
                                                          ((ConstantExpression) expression.Expression)
                                                         .Value
                                                         )
                                                ?.ToString()
                                                .Replace("'", "''")
                                );
                    else
                        body.Add("{" + foundMemberInfo.GetValue(
                                                               ((ConstantExpression) expression.Expression)
                                                              .Value
                                                              )
                                                     ?.ToString() + "}");

                    break;
                }
            }
        }

        /// <summary>
        /// Convert nodes are passed through to their operand. Not wraps its operand so that it
        /// reads NOT (...) after reversal. Other unary kinds add nothing.
        /// </summary>
        private static void UnaryToString(this List<string> body, UnaryExpression expression, bool isSet = false)
        {
            // извлечение левой части выражения
            if (expression.NodeType == ExpressionType.Convert) body.ExtractExpression(expression.Operand, isSet);
            else if (expression.NodeType == ExpressionType.Not)
            {
                body.Add(")");
                body.ExtractExpression(expression.Operand, isSet);
                body.Add("NOT (");
            }
        }

        /// <summary>
        /// Follows the member chain down to its root and returns true for a constant or a null
        /// root.
        /// </summary>
        private static bool IsCaptured(Expression expression)
        {
            while (expression is MemberExpression member) expression = member.Expression;
            return expression == null || expression is ConstantExpression;
        }

        private static void BinaryToString(this List<string> body, BinaryExpression expression, bool isSet = false)
        {
            switch (expression.NodeType)
            {
                case ExpressionType.And:
                case ExpressionType.AndAlso:
                    // In WHERE mode each side is wrapped in parentheses, so a && b reads (a) AND
                    // (b) after reversal.
                    if (!isSet) body.Add(")");

                    body.ExtractExpression(expression.Right, isSet);

                    if (!isSet) body.Add("(");

                    body.Add(isSet ? ", " : " AND ");

                    if (!isSet) body.Add(")");

                    body.ExtractExpression(expression.Left, isSet);

                    if (!isSet) body.Add("(");

                    break;
                case ExpressionType.Or:
                case ExpressionType.OrElse:
                    if (isSet) throw new Exception("Неподдерживаемая операция!");

                    // Or joins both sides with OR and adds no parentheses of its own.
                    body.ExtractExpression(expression.Right);
                    body.Add(" OR ");
                    body.ExtractExpression(expression.Left);
                    break;
                case ExpressionType.Equal:
                    // The right operand is quoted and the left is not. With Id mapped to ID, x =>
                    // x.Id == 5 adds ', 5, ', " = ", ID, which reverses to ID = '5'. Writing the
                    // constant on the left would quote the column instead.
                    body.Add("'");
                    body.ExtractExpression(expression.Right, isSet);
                    body.Add("'");
                    body.Add(" = ");
                    body.ExtractExpression(expression.Left, isSet);
                    break;
                case ExpressionType.NotEqual:
                    if (isSet) throw new Exception("Неподдерживаемая операция!");

                    body.Add("'");
                    body.ExtractExpression(expression.Right);
                    body.Add("'");
                    body.Add(" <> ");
                    body.ExtractExpression(expression.Left);
                    break;
                default:
                    throw new Exception("Неподдерживаемая операция!");
            }
        }

        private static void MethodCallToString(this List<string> body,
                                               MethodCallExpression expression,
                                               bool isSet = false
        )
        {
            // Only the method name is checked. The first argument is the pattern and
            // expression.Object is the column, so with Name mapped to NAME,
            // x.Name.StartsWith("ab") gives NAME LIKE 'ab%', and Contains gives NAME LIKE '%ab%'.
            switch (expression.Method.Name)
            {
                case "StartsWith":
                    body.Add("%' ");
                    body.ExtractExpression(expression.Arguments.FirstOrDefault());
                    body.Add(" LIKE '");
                    break;
                case "EndsWith":
                    body.Add("' ");
                    body.ExtractExpression(expression.Arguments.FirstOrDefault());
                    body.Add(" LIKE '%");
                    break;
                case "Contains":
                    body.Add("%' ");
                    body.ExtractExpression(expression.Arguments.FirstOrDefault());
                    body.Add(" LIKE '%");
                    break;
                default:
                    throw new Exception("Неподдерживаемая операция!");
            }

            // The object is added last, so after reversal the column stands first.
            body.ExtractExpression(expression.Object, isSet);
        }

        private static void ConstantToString(this List<string> body, ConstantExpression expression, bool isSet = false)
        {
            // A constant is inlined with single quotes doubled. In WHERE mode a Guid constant is
            // put in braces instead.
            if (!(expression.Value is Guid) || isSet)
                body.Add(
                         expression.Value.ToString().Replace("'", "''")
                        );
            else
                body.Add("{" + expression.Value?.ToString() + "}");
        }
    }
}
