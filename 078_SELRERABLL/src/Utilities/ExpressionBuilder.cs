/*
 * Builds boolean expression trees from smaller ones for repository methods such as GetByParams and
 * DeleteByParams. GetEqualOrExpression ORs equality tests of one member against each value.
 * GetExpression folds a list of predicates with And or Or. Both return null when given no input.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace SELRERA.BLL.Utilities
{
    public static class ExpressionBuilder
    {
        public static Expression<Func<TSource, bool>> GetEqualOrExpression<TSource>(Expression<Func<TSource, Guid>> expression, IEnumerable<Guid> Ids)
        {
            // Guid overload, so callers can pass a Guid member selector without type arguments.
            return GetEqualOrExpression<TSource, Guid>(expression, Ids);
        }

        public static Expression<Func<TSource, bool>> GetEqualOrExpression<TSource, T>(Expression<Func<TSource, T>> expression, IEnumerable<T> values)
        {
            Expression<Func<TSource, bool>> resultexp = null;
            var param = Expression.Parameter(typeof(TSource));
            // A Convert wrapper, if present, is stripped to reach the member access. Anything
            // other than a member access throws.
            var leftExpr = ((expression.Body as UnaryExpression)?.Operand ?? expression.Body) as MemberExpression;
            if (leftExpr == null) throw new Exception("Неверное выражение");
            using (var enumerator = values.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    // Each value is captured by its own local, so every comparison keeps its own
                    // value.
                    T val = enumerator.Current;
                    Expression<Func<T>> right = () => val;
                    Expression<Func<T>> left = () => val;
                    // For values {a, b} this produces member == a, then member == a | member == b
                    // on the next pass.
                    Expression<Func<TSource, bool>> finaleexpression = Expression.Lambda<Func<TSource, bool>>(Expression.Equal(leftExpr, right.ReturnType == leftExpr.Type ? right.Body : left.Body), param);
                    if (resultexp == null)
                        resultexp = finaleexpression;
                    else
                        resultexp = Expression.Lambda<Func<TSource, bool>>(Expression.Or(resultexp.Body, finaleexpression.Body), param);
                }
            }

            return resultexp;
        }


        /// <summary>
        /// The first predicate is taken as is, and each following body is joined to the accumulated
        /// one. For example, p0, p1, p2 with And give (p0 &amp; p1) &amp; p2.
        /// </summary>
        public static Expression<Func<TSource, bool>> GetExpression<TSource>(this IEnumerable<Expression<Func<TSource, bool>>> expressions, ExpressionType expressionType)
        {
            Expression<Func<TSource, bool>> resultexp = null;
            var param = Expression.Parameter(typeof(TSource));
            foreach (var expression in expressions)
            {
                if (resultexp == null)
                    resultexp = expression;
                else
                    resultexp = Expression.Lambda<Func<TSource, bool>>(expressionType.BinaryExprByType(resultexp.Body, expression.Body), param);
            }

            return resultexp;
        }

        /// <summary>
        /// Only And and Or are supported. Both map to the non-short-circuit operators, and any
        /// other type throws ArgumentException.
        /// </summary>
        private static BinaryExpression BinaryExprByType(this ExpressionType expressionType, Expression left, Expression Right)
        {
            switch (expressionType)
            {
                case ExpressionType.And:
                    return Expression.And(left, Right);
                case ExpressionType.Or:
                    return Expression.Or(left, Right);
                default: throw new ArgumentException("Тип не поддерживается", nameof(expressionType));
            }
        }
    }
}
