// Stands in for MPFitLib (MPFIT): bounded / fixed-parameter Levenberg-Marquardt least squares on a user
// residual function; the linear algebra of each step is handed on to MathNet.Numerics.
using System;
using System.Collections.Generic;
using MathNet.Numerics.LinearAlgebra;

namespace MPFitLib
{
    /// <summary>Fills dy with the m residuals for parameters p; dvec (derivatives) may be null. Returns a negative value on failure.</summary>
    public delegate int mp_func(double[] p, double[] dy, IList<double>[] dvec, object prv);

    /// <summary>Constraints of one parameter: fixed, or limited below (index 0) / above (index 1).</summary>
    public class mp_par
    {
        public int isFixed;
        public int[] limited = new int[2];
        public double[] limits = new double[2];
    }

    public class mp_config
    {
        public double ftol = 1e-10, xtol = 1e-10;
        public int maxiter = 200;
    }

    public class mp_result
    {
        public double bestnorm, orignorm;
        public int niter, nfev, status, npar, nfree;
        public double[] xerror;
        public mp_result(int npar) { this.npar = npar; xerror = new double[npar]; }
    }

    public static class MPFit
    {
        /// <summary>
        /// Minimises the sum of squared residuals of funct over the free parameters of xall (changed in place).
        /// Returns 1 when the sum of squares converged, 2 when the parameters converged, 5 at the iteration limit,
        /// 0 on bad input, or the negative value the residual function returned.
        /// </summary>
        public static int Solve(mp_func funct, int m, int npar, double[] xall, mp_par[] pars, mp_config config, object prv, mp_result result, System.IO.TextWriter logger)
        {
            if (funct == null || m <= 0 || npar <= 0 || xall == null || xall.Length < npar) return 0;
            var cfg = config ?? new mp_config();
            var free = new List<int>();
            double[] lo = new double[npar], hi = new double[npar];
            for (int j = 0; j < npar; j++)
            {
                mp_par p = pars != null && j < pars.Length ? pars[j] : null;
                lo[j] = p != null && p.limited != null && p.limited[0] != 0 ? p.limits[0] : double.NegativeInfinity;
                hi[j] = p != null && p.limited != null && p.limited.Length > 1 && p.limited[1] != 0 ? p.limits[1] : double.PositiveInfinity;
                if (p == null || p.isFixed == 0) free.Add(j);
                if (xall[j] < lo[j] || xall[j] > hi[j]) return 0; // start value outside its limits
            }
            int nfev = 0, status;
            Func<double[], double[], int> eval = (x, f) => { nfev++; return funct(x, f, null, prv); };
            double[] fvec = new double[m], trial = new double[m];
            if ((status = eval(xall, fvec)) < 0) return status;
            double chi2 = SumSq(fvec), orig = chi2, lambda = 1e-3;
            int n = free.Count, iter = 0;
            status = n == 0 || chi2 == 0 ? 1 : 0;
            var J = Matrix<double>.Build.Dense(m, Math.Max(n, 1));
            double[] xt = new double[npar], fh = new double[m];
            while (status == 0)
            {
                if (++iter > cfg.maxiter) { status = 5; break; }
                // forward-difference Jacobian of the residuals, stepping away from a limit
                for (int k = 0; k < n; k++)
                {
                    int j = free[k];
                    double h = Math.Sqrt(2.2e-16) * Math.Max(Math.Abs(xall[j]), 1e-4);
                    if (xall[j] + h > hi[j]) h = -h;
                    Array.Copy(xall, xt, npar); xt[j] += h;
                    int s = eval(xt, fh); if (s < 0) return s;
                    for (int i = 0; i < m; i++) J[i, k] = (fh[i] - fvec[i]) / h;
                }
                var g = J.TransposeThisAndMultiply(Vector<double>.Build.DenseOfArray(fvec));
                // a parameter at a limit that the step would push past it is held there this iteration (pegged)
                for (int k = 0; k < n; k++)
                {
                    int j = free[k];
                    if ((xall[j] >= hi[j] && g[k] < 0) || (xall[j] <= lo[j] && g[k] > 0))
                    { for (int i = 0; i < m; i++) J[i, k] = 0; g[k] = 0; }
                }
                var JtJ = J.TransposeThisAndMultiply(J);
                bool improved = false;
                while (!improved)
                {
                    var A = JtJ.Clone();
                    for (int k = 0; k < n; k++) A[k, k] += lambda * Math.Max(JtJ[k, k], 1e-12);
                    var delta = A.Solve(-g);
                    Array.Copy(xall, xt, npar);
                    double dxn = 0, xn = 0;
                    for (int k = 0; k < n; k++)
                    {
                        int j = free[k];
                        xt[j] = Math.Min(hi[j], Math.Max(lo[j], xall[j] + delta[k]));
                        dxn += (xt[j] - xall[j]) * (xt[j] - xall[j]); xn += xall[j] * xall[j];
                    }
                    int s = eval(xt, trial); if (s < 0) return s;
                    double chi2new = SumSq(trial);
                    if (!double.IsNaN(chi2new) && chi2new <= chi2)
                    {
                        improved = true;
                        double rel = chi2 > 0 ? (chi2 - chi2new) / chi2 : 0;
                        Array.Copy(xt, xall, npar); Array.Copy(trial, fvec, m); chi2 = chi2new;
                        lambda = Math.Max(lambda / 10, 1e-12);
                        if (rel <= cfg.ftol) status = 1;
                        else if (Math.Sqrt(dxn) <= cfg.xtol * Math.Sqrt(xn)) status = 2;
                    }
                    else if ((lambda *= 10) > 1e16) { status = 1; break; } // no step lowers the sum of squares any more
                }
            }
            if (result != null)
            {
                result.bestnorm = chi2; result.orignorm = orig; result.niter = iter; result.nfev = nfev;
                result.status = status; result.npar = npar; result.nfree = n;
                if (n > 0)
                {   // 1-sigma errors from the inverse curvature matrix at the minimum
                    var cov = J.TransposeThisAndMultiply(J).PseudoInverse();
                    for (int k = 0; k < n; k++) result.xerror[free[k]] = Math.Sqrt(Math.Max(0, cov[k, k]));
                }
            }
            return status;
        }

        static double SumSq(double[] f) { double s = 0; foreach (var v in f) s += v * v; return s; }
    }
}
