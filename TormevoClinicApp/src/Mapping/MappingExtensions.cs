/*
 * Adds an AutoMapper shorthand that marks the selected destination member ignored and returns the
 * same map expression for chaining.
 */
using System;
using System.Linq.Expressions;
using AutoMapper;

namespace Tormevo.Clinic.App.Mapping {
    public static class MappingExtensions {
        public static IMappingExpression<TSource, TDestination> Ignore<TSource,TDestination>(this IMappingExpression<TSource, TDestination> map, Expression<Func<TDestination, object>> selector) {
            map.ForMember(selector, config => config.Ignore());
            return map;
        }
    }
}
