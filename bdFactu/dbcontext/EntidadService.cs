/*
 * Wraps a tscFactu context and returns the context that Entry reports for a given enumeraciones
 * entity, cast back to tscFactu.
 */
using bdFactu.db;
using Microsoft.EntityFrameworkCore;

namespace bdFactu.dbcontext
{
    public class EntidadService
    {
        private readonly bdFactu.tscFactu _context;

        public EntidadService(bdFactu.tscFactu context)
        {
            _context = context;
        }

        public bdFactu.tscFactu GetContextFromEntity(enumeraciones entidad)
        {
            var entry = _context.Entry(entidad);
            return (bdFactu.tscFactu)entry.Context;
        }
    }
}
