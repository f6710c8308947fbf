/*
 * A list holding one page of a query, with counts and navigation flags computed once in the
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace CatalogoWeb.ViewModels
{
    public class PaginatedList<T> : List<T>
    {
        public int PageIndex { get; private set; }
        public int PageSize { get; private set; }
        public int TotalCount { get; private set; }
        public int TotalPages { get; private set; }

        public PaginatedList(IQueryable<T> source, int pageIndex, int pageSize)
        {
            PageIndex = pageIndex;
            PageSize = pageSize;
            // Count runs the query separately, before the page itself is fetched.
            TotalCount = source.Count();
            // Example: 23 items at PageSize 10 give 2.3, rounded up to 3 pages.
            TotalPages = (int)Math.Ceiling(TotalCount / (double)PageSize);

            // PageIndex is zero-based: index 2 with size 10 skips 20 items and takes up to 10.
            this.AddRange(source.Skip(PageIndex * PageSize).Take(PageSize));
        }

        public bool HasPreviousPage
        {
            get
            {
                return (PageIndex > 0);
            }
        }

        public bool HasNextPage
        {
            get
            {
                return ((PageIndex + 1) < TotalPages);
            }
        }
    }
}
